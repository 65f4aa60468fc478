' Draws one cross-section's bridge opening onto CanvasCh as filled WPF paths: a left abutment, a
' right abutment, one shape per pier and the bridge deck. Each shape is built as path-markup text
' in sData from the StaEl ground points of section SecNo, where index 0 is the station and index 1
' the elevation. Stations are offset by Scx, and XCanvasCh and YCanvasCh map the points to canvas
' coordinates. The stages must run in order, because the left-abutment stage stores the low-chord
' start in p1x and the earth stage stores the right crossing in p3x, and the deck stage reads
' both. Any exception ends the drawing with no message, and shapes already added stay on the
' canvas.
Imports System
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.Win32
Imports System.Windows.Threading
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    'Declare for this class   @  4:23 PM 7/1/2014

    Public Sub DrawBridgeDeck(ByVal Scx As Single)

        'Draws Bridge Deck   @  4/1/18
        Try

            'Declare
            Dim xPt, y As Single
            ' p1x keeps the left start point (station plus Scx) at the low chord and p3x keeps the
            ' right crossing. p2x is scratch for interpolated offsets, and abutOff is the
            ' horizontal run of a sloped abutment face.
            Dim p1x, p2x, p3x, abutOff As Single

            'Set Variables
            Dim Elev As Single = LCrdEl(SecNo)
            'Set left abutement path
            Dim pLAbut As New System.Windows.Shapes.Path
            pLAbut.Name = "LeftAbut"
            pLAbut.ToolTip = "Left Abutment"
            pLAbut.Stroke = Brushes.DarkGray
            pLAbut.StrokeThickness = 1
            pLAbut.Fill = AbutBrush
            ' Each " M x,y" starts a figure and each " L x,y" adds a straight segment. The numbers
            ' are written with the invariant culture so the decimal separator is always a point,
            ' which Geometry.Parse accepts.
            sData = ""  'Resets path

            'Set Left Station to first point >Elev at previous point below Elev
            xPt = 0.0
            y = 0.0
            Dim DeckHigh As Single
            ' A slot whose station and elevation are both zero or less counts as unused and is
            ' skipped. The scan stops at the first point after slot 1 that lies below Elev, which
            ' is the low chord LCrdEl.
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                    If Elev > StaEl(X, 1, SecNo) And X > 1 Then
                        If Elev <= StaEl(X - 1, 1, SecNo) Then
                            ' Linear interpolation of where the ground crosses Elev. For example,
                            ' with (10,105) then (20,95) and Elev 100, p2x = 10*5/10 = 5, so xPt =
                            ' 20-5 = 15.
                            p2x = StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                            p2x *= Elev - StaEl(X, 1, SecNo)
                            p2x /= Math.Abs(StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                            y = Elev
                            xPt = StaEl(X, 0, SecNo) - p2x
                            Exit For
                        Else 'Set first point at Elev
                            ' The previous point is also below Elev, so the start is placed at the
                            ' current station without interpolating.
                            y = Elev
                            xPt = StaEl(X, 0, SecNo)
                            Exit For
                        End If
                    End If
                End If
            Next

            ' If no point below Elev is found, xPt and y stay 0, so the start becomes station Scx
            ' at elevation 0.
            X1 = xPt + Scx    'Assign StartPt X in terms of StaEl
            Y1 = y
            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
            ' p1x keeps this start for the earth search and the deck outline further down.
            p1x = CSng(X1)
            ' After Exit For, X holds the index of the first point below Elev. If the loop ran
            ' out, X is MaxSecPts + 1 and the next loop adds nothing.
            Z = X

            'Draw main toe to TS.  If under TS....draw toe to centerline.
            For X = Z To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                    ' Adds the bed points that are under the low chord and left of the left
                    ' abutment station StaAbL. This traces the ground from the start toward the
                    ' abutment toe.
                    If Elev > StaEl(X, 1, SecNo) And StaEl(X, 0, SecNo) < StaAbL(SecNo) Then
                        y = StaEl(X, 1, SecNo) 'Move to next point & draw
                        xPt = StaEl(X, 0, SecNo)
                        X2 = xPt + Scx
                        Y2 = y
                        sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    End If
                End If
            Next X

            'Draw Left Abutment
            xPt = 0.0
            y = 0.0
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                    ' Finds the first used point right of StaAbL so the ground elevation at StaAbL
                    ' can be taken from it and its predecessor.
                    If StaEl(X, 0, SecNo) > StaAbL(SecNo) And X > 1 Then
                        If StaEl(X - 1, 0, SecNo) <= StaAbL(SecNo) Then
                            ' For example, with (30,90) then (40,94) and StaAbL 35: Dy = -4, Dx =
                            ' 10, p2x = 5*-4/10 = -2, so y = 92.
                            Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                            Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                            p2x = StaEl(X, 0, SecNo) - StaAbL(SecNo)
                            p2x = p2x * Dy / Dx
                            y = StaEl(X, 1, SecNo) + p2x
                            ' Ground at StaAbL above the low chord collapses the toe onto the
                            ' start point.
                            If y > Elev Then
                                X2 = X1
                                Y2 = Y1
                            Else
                                xPt = StaAbL(SecNo)
                                X2 = xPt + Scx
                                Y2 = y
                            End If
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        Else
                            ' Reached when the preceding point also lies right of StaAbL, which
                            ' happens only when X is 2. The current point's elevation is then used
                            ' at StaAbL unchanged.
                            y = StaEl(X, 1, SecNo)
                            xPt = StaAbL(SecNo)
                            X2 = xPt + Scx
                            Y2 = y
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        End If
                        Exit For
                    End If
                End If
            Next
            ' Y1 equals Elev whenever a start crossing was found, so the face top sits on the low
            ' chord.
            X3 = X2
            Y3 = Y1

            ' For example, with Elev 100, a toe at 92 and AbutSl 2, abutOff = 16. The face top is
            ' drawn 16 left of the toe station.
            abutOff = (Elev - Y2) * AbutSl(SecNo)
            sData = sData & " L " & Convert.ToString(XCanvasCh(CSng(X3 - abutOff)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(CSng(Y3)), CultureInfo.InvariantCulture)   ' Draw abutment line to toe
            ' Closes the figure back to the start along the low chord.
            sData = sData & " L " & Convert.ToString(XCanvasCh(CSng(X1)), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(CSng(Y1)), CultureInfo.InvariantCulture)   ' Draw abutment toe to begin line
            pLAbut.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(pLAbut)     'Add pLAbut to Canvas for later calls

            'Set right abutement path
            Dim pRAbut As New System.Windows.Shapes.Path
            pRAbut.Name = "RightAbut"
            pRAbut.ToolTip = "Right Abutment"
            pRAbut.Stroke = Brushes.DarkGray
            pRAbut.StrokeThickness = 1
            pRAbut.Fill = AbutBrush
            sData = ""

#Region "Draws Abutments"
            'Draws Right Abutment

            'Set Right Abutment Toe
            xPt = 0.0
            y = 0.0
            X1 = 0.0
            Y1 = 0.0
            ' Same search as the left toe, but at StaAbR. The interpolated point becomes the start
            ' of the right abutment figure.
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                    If StaEl(X, 0, SecNo) > StaAbR(SecNo) And X > 1 Then
                        If StaEl(X - 1, 0, SecNo) <= StaAbR(SecNo) Then
                            Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                            Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                            p2x = StaEl(X, 0, SecNo) - StaAbR(SecNo)
                            p2x = p2x * Dy / Dx
                            y = StaEl(X, 1, SecNo) + p2x
                            ' Ground above the low chord at StaAbR leaves sData empty. The right
                            ' abutment is then skipped by the jump to overabut.
                            If y > Elev Then Exit For
                            xPt = StaAbR(SecNo)
                            X1 = xPt + Scx     'Assign StartPt X in terms of StaEl
                            Y1 = y
                            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                        Else
                            ' As on the left side, this branch takes the current point's elevation
                            ' when point 1 is already right of StaAbR.
                            y = StaEl(X, 1, SecNo)
                            xPt = StaAbR(SecNo)
                            X1 = xPt + Scx     'Assign StartPt X in terms of StaEl
                            Y1 = y
                            sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                        End If
                        Exit For
                    End If
                End If
            Next

            ' Uses the toe elevation Y1. The face top is drawn abutOff to the right of StaAbR.
            abutOff = (Elev - Y1) * AbutSl(SecNo)

            'If sData not ="" then Draw right abutment
            If sData <> "" Then

                'Draw main toe to TS.  If under TS....draw toe to centerline.
                Z = X
                ' Scans from index 1 and adds bed points under the low chord that lie right of
                ' StaAbR, walking from the toe toward the right bank.
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                        If Elev > StaEl(X, 1, SecNo) And StaEl(X, 0, SecNo) > StaAbR(SecNo) Then
                            y = StaEl(X, 1, SecNo) 'Move to next point & draw
                            xPt = StaEl(X, 0, SecNo)
                            X2 = xPt + Scx
                            Y2 = y
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        End If
                    End If
                Next X
            End If

            'Draw Earth Under Bridge Deck
            xPt = 0.0
            ' Searches, from the left start station (p1x minus Scx), for the first point with
            ' positive elevation that reaches Elev. This is where the ground rises back to the low
            ' chord on the right side.
            y = 0.0
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) >= p1x - Scx And StaEl(X, 1, SecNo) > 0 Then
                    If Elev <= StaEl(X, 1, SecNo) And X > 1 Then
                        If Elev >= StaEl(X - 1, 1, SecNo) Then
                            ' For example, with (70,96) then (80,104) and Elev 100, p2x = 10*4/8 =
                            ' 5, so xPt = 70+5 = 75.
                            p2x = StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                            p2x *= Elev - StaEl(X - 1, 1, SecNo)
                            p2x /= Math.Abs(StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                            y = Elev
                            xPt = StaEl(X - 1, 0, SecNo) + p2x
                            Exit For
                        Else 'Set first point at Elev
                            ' The previous point is also at or above Elev, so the current point is
                            ' used as the crossing.
                            y = Elev
                            xPt = StaEl(X, 0, SecNo)
                            Exit For
                        End If
                    End If
                End If
            Next
            X2 = xPt + Scx
            Y2 = y
            ' p3x is set before the jump below, so the deck stage has it even when the right
            ' abutment is skipped. If no crossing was found, p3x is just Scx.
            p3x = (CSng(X2))
            If sData = "" Then GoTo overabut
            ' The right figure runs from the last bed point up to the earth crossing, along the
            ' low chord to the face top, and down to the toe.
            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
            X3 = StaAbR(SecNo) + Scx
            Y3 = Elev
            sData = sData & " L " & Convert.ToString(XCanvasCh(X3 + abutOff), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y3), CultureInfo.InvariantCulture)   ' Draw abutment line to toe
            sData = sData & " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)   ' Draw abutment
            pRAbut.Data = Geometry.Parse(sData)
            CanvasCh.Children.Add(pRAbut)
#End Region

' Piers and the deck are drawn whether or not the right abutment was.
overabut:

            'Draw Piers
            Dim pPier As New System.Windows.Shapes.Path
            ' PierStaWid(Z,0) is the pier station and PierStaWid(Z,1) its width. A pier is drawn
            ' only when both are positive.
            For Z = 1 To MaxPiers
                If PierStaWid(Z, 1, SecNo) > 0 And PierStaWid(Z, 0, SecNo) > 0 Then
                    pPier = New System.Windows.Shapes.Path
                    pPier.Name = "Pier" & Z.ToString
                    pPier.ToolTip = "Pier " & Z.ToString
                    pPier.Stroke = Brushes.DarkGray
                    pPier.StrokeThickness = 1
                    pPier.Fill = PierBrush
                    ' The pier takes the abutment brush only when a scour computation is active
                    ' and ScourPierShp is positive.
                    If ScourD50(SecNo) > 0 Then    'Scour computation active
                        If ScourPierShp(SecNo) > 0 Then    'Scour occurs at pier
                            pPier.Fill = AbutBrush
                        End If
                    End If
                    sData = ""      'Resets path
                    'Set FirstPoint for that pier station above main toe

                    'Set Pier left & right Station
                    Dim PierL As Single = PierStaWid(Z, 0, SecNo) - (PierStaWid(Z, 1, SecNo) * 0.5)
                    Dim PierR As Single = PierStaWid(Z, 0, SecNo) + (PierStaWid(Z, 1, SecNo) * 0.5)

                    'Set left of Pier to Elev
                    xPt = PierL
                    ' The test reads StaEl(X-1, ...), so row 0 is read when X is 1. If no pair
                    ' brackets PierL and no station matches it exactly, y keeps the value it held
                    ' from earlier steps.
                    For X = 1 To MaxSecPts
                        If StaEl(X - 1, 0, SecNo) < PierL And StaEl(X, 0, SecNo) > PierL Then       'INTERPOLATION
                            Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                            Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                            p2x = StaEl(X, 0, SecNo) - PierL
                            p2x = p2x * Dy / Dx
                            y = StaEl(X, 1, SecNo) + p2x
                            Exit For
                        ElseIf StaEl(X, 0, SecNo) = PierL Then
                            y = StaEl(X, 1, SecNo)
                            Exit For
                        End If
                    Next
                    ' xPt is always PierL here, so the pier's left edge is vertical.
                    X1 = xPt + Scx    'Assign StartPt X in terms of StaEl
                    Y1 = y

                    'Draw line down to Elev
                    sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                    X2 = X1
                    Y2 = Elev
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                    X2 = PierR + Scx
                    Y2 = Elev
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                    'Right Element
                    xPt = PierR
                    For X = 1 To MaxSecPts
                        If StaEl(X - 1, 0, SecNo) < PierR And StaEl(X, 0, SecNo) > PierR Then        'INTERPOLATION
                            Dy = StaEl(X - 1, 1, SecNo) - StaEl(X, 1, SecNo)
                            Dx = Math.Abs(StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo))
                            p2x = StaEl(X, 0, SecNo) - PierR
                            p2x = p2x * Dy / Dx
                            y = StaEl(X, 1, SecNo) + p2x
                            Exit For
                        ElseIf StaEl(X, 0, SecNo) = PierR Then
                            y = StaEl(X, 1, SecNo)
                            Exit For
                        End If
                    Next
                    X2 = xPt + Scx
                    Y2 = y
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                    'Center run
                    For X = MaxSecPts To 1 Step -1
                        If StaEl(X, 0, SecNo) > PierL And StaEl(X, 0, SecNo) < PierR Then
                            y = StaEl(X, 1, SecNo)
                            xPt = StaEl(X, 0, SecNo)
                            X2 = xPt + Scx
                            Y2 = y
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        End If
                    Next

                    'Return to FirstPoint above main toe
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                    pPier.Data = Geometry.Parse(sData)
                    CanvasCh.Children.Add(pPier)
                End If
            Next Z

#Region "Impliment Bridge Deck"
            ' DeckHigh is the highest ground elevation in the section, never below 0.
            DeckHigh = 0
            For X = 1 To MaxSecPts
                If StaEl(X, 1, SecNo) > DeckHigh Then DeckHigh = StaEl(X, 1, SecNo)
            Next

            ' The deck is drawn only when the low chord is above the channel invert, the high
            ' chord is above the low chord, and the low chord is below the highest ground.
            If LCrdEl(SecNo) > ChInvEl(SecNo) And HCrdEl(SecNo) > LCrdEl(SecNo) And LCrdEl(SecNo) < DeckHigh Then
                ' BDeck is the high chord elevation, the top of the deck.
                Dim BDeck As Single = HCrdEl(SecNo)
                Dim pBDeck As New System.Windows.Shapes.Path
                pBDeck.Name = "BridgeDeck"
                pBDeck.ToolTip = "Bridge Deck"
                pBDeck.Stroke = Brushes.DarkGray
                pBDeck.StrokeThickness = 2
                pBDeck.Fill = BrDeckBrush
                sData = ""  'Resets path
                'Set Left deck Station to first point > BridgeDeck at previous point below BridgeDeck
                Z = 0
                X = 0
                ' When the deck is above all ground, the left edge is vertical at point 1's
                ' station, from BDeck down to that point's ground. X = 1 makes the next loop start
                ' at point 1.
                If BDeck > DeckHigh Then
                    X1 = StaEl(1, 0, SecNo) + Scx
                    Y1 = BDeck
                    sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                    X2 = X1
                    Y2 = StaEl(1, 1, SecNo)
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)   'Draw deck to left abut
                    X = 1
                Else
                    xPt = 0.0
                    y = 0.0
                    ' Finds where the ground first drops below BDeck, interpolating as in the
                    ' low-chord search above.
                    For X = 1 To MaxSecPts
                        If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                            If BDeck > StaEl(X, 1, SecNo) And X > 1 Then
                                If BDeck <= StaEl(X - 1, 1, SecNo) Then
                                    p2x = StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                                    p2x *= BDeck - StaEl(X, 1, SecNo)
                                    p2x /= Math.Abs(StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                                    y = BDeck
                                    xPt = StaEl(X, 0, SecNo) - p2x
                                    Exit For
                                Else
                                    ' The previous point is also below BDeck, so xPt and y are
                                    ' left at 0 to trigger the fallback below.
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    ' Fallback when no drop was found: start at point 1's station at deck height.
                    If xPt = 0 And y = 0 Then
                        xPt = StaEl(1, 0, SecNo)
                        y = BDeck
                        X = 1
                    End If

                    X1 = xPt + Scx    'Assign StartPt X in terms of StaEl
                    Y1 = y
                    sData = " M " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)
                End If
                Z = X

                'Draw main toe to TS.  If under TS....draw toe to centerline.
                For X = Z To MaxSecPts
                    ' Adds bed points between the low chord and BDeck, tracing the left bank under
                    ' the deck.
                    If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) >= Elev Then
                        If BDeck > StaEl(X, 1, SecNo) And StaEl(X, 1, SecNo) >= Elev Then
                            y = StaEl(X, 1, SecNo) 'Move to next point & draw
                            xPt = StaEl(X, 0, SecNo)
                            X2 = xPt + Scx
                            Y2 = y
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                        End If
                    End If
                    ' Stops at the first point below the low chord. An unused slot whose elevation
                    ' is under Elev also stops the loop.
                    If StaEl(X, 1, SecNo) < Elev Then Exit For
                Next X

                'Draw deck over earth at Elev up to right abut
                X2 = p1x
                Y2 = Elev
                sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                X2 = p3x
                sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)

                'Draw deck over right abutement
                For X = 1 To MaxSecPts
                    If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                        ' Adds points right of the p3x station that lie below BDeck. Z records the
                        ' index of the last one added, for the search further down.
                        If BDeck > StaEl(X, 1, SecNo) And StaEl(X, 0, SecNo) > p3x - Scx Then
                            y = StaEl(X, 1, SecNo) 'Move to next point & draw
                            xPt = StaEl(X, 0, SecNo)
                            X2 = xPt + Scx
                            Y2 = y
                            sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                            Z = X
                        End If
                    End If
                Next X
                ' The far edge is taken from the largest station with positive elevation in
                ' section SecNo.
                If BDeck > DeckHigh Then
                    xPt = 0.0
                    For Z = 1 To MaxSecPts
                        If StaEl(Z, 1, SecNo) > 0 Then
                            If StaEl(Z, 0, SecNo) > xPt Then
                                xPt = StaEl(Z, 0, SecNo)
                            End If
                        End If
                    Next
                    ' The far edge is vertical at that station. It drops to point 1's elevation,
                    ' then rises to BDeck.
                    X2 = xPt + Scx
                    Y2 = StaEl(1, 1, SecNo)
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)   'Draw additional deck over bulge
                    Y2 = BDeck
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)   'Draw additional deck over bulge
                Else

                    'Draw deck to drop at BridgeDeck
                    xPt = 0.0
                    y = 0.0
                    ' Finds where the ground rises to BDeck right of p3x. For example, with
                    ' (90,104) then (100,112) and BDeck 108, p2x = 10*4/8 = 5, so xPt = 95.
                    For X = Z To MaxSecPts
                        If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                            If BDeck <= StaEl(X, 1, SecNo) And StaEl(X, 0, SecNo) > p3x - Scx Then
                                If BDeck >= StaEl(X - 1, 1, SecNo) Then
                                    p2x = StaEl(X, 0, SecNo) - StaEl(X - 1, 0, SecNo)
                                    p2x *= BDeck - StaEl(X - 1, 1, SecNo)
                                    p2x /= Math.Abs(StaEl(X, 1, SecNo) - StaEl(X - 1, 1, SecNo))
                                    y = BDeck
                                    xPt = StaEl(X - 1, 0, SecNo) + p2x
                                    Exit For
                                Else
                                    ' The previous point is already at or above BDeck, so xPt
                                    ' stays 0.
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' Falls back to the station of the last point added right of p3x.
                    If xPt = 0 Then xPt = StaEl(Z, 0, SecNo)
                    X2 = xPt + Scx
                    Y2 = BDeck
                    sData = sData & " L " & Convert.ToString(XCanvasCh(X2), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y2), CultureInfo.InvariantCulture)
                End If
                ' Closes the deck figure along the top at BDeck back to its start.
                sData = sData & " L " & Convert.ToString(XCanvasCh(X1), CultureInfo.InvariantCulture) & "," & Convert.ToString(YCanvasCh(Y1), CultureInfo.InvariantCulture)

                pBDeck.Data = Geometry.Parse(sData)
                ' The deck is added last, so it renders above the abutments and piers when their
                ' ZIndex values are equal.
                CanvasCh.Children.Add(pBDeck)
            End If
#End Region

        Catch
        End Try

    End Sub

End Class
