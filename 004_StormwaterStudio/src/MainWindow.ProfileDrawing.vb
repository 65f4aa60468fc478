' Draws an elevation-versus-reach profile of the selected lines onto Canvas2. DrawProfile runs in
' two phases. First, unless IsEditingProfile is set, it derives the plot window and tick spacings
' from the selected lines' inverts, grades, surfaces, hydraulic grades and crossings, and stores
' them in shared fields (BeginX, BeginY, Scx, Scy, XTicks, YTicks, the window extents and their
' Orig copies). Second, it clears the canvas and adds every shape in a fixed order: grid, axes,
' structures, ground, pipe bodies, crossings, grade lines and legend. Every position goes through
' XCanvas2 and YCanvas2 only after the window is set. A single-line profile also draws short stubs
' of its neighbouring lines.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the whole profile on every call. With IsEditingProfile False it first recomputes
    ''' the window and tick spacing; with it True the window of the previous call is kept, so an
    ''' edit does not rescale the view. Shapes are then added in a fixed order, so later shapes
    ''' paint over earlier ones: grid, axes, the start structure, then for each selected line its
    ''' ground, structures, pipe body, crossings, labels and grade lines, and finally the legend
    ''' row. When no lines exist the canvas is cleared and the method returns with nothing drawn.
    ''' </summary>
    Private Sub DrawProfile()
        ' One Label variable serves every text item, but each item gets a fresh Label before it is
        ' set up, because a WPF element can have only one parent and cannot be added to the canvas
        ' twice.
        Dim legend As System.Windows.Controls.Label
        'used to switch from US to Metric (using global GoMetric  = True or False)
        Dim MCales As Boolean = True
        ' Receives a label's DesiredSize after Measure, so each text item can be centred or offset
        ' by its own width and height before it is placed.
        Dim ExtentSize As System.Windows.Size
        ' Scaling phase. Skipped while a profile is being edited, so BeginX, BeginY, Scx, Scy, the
        ' tick counts and the window extents keep their values from the previous call and the view
        ' does not jump.
        If IsEditingProfile = False Then
            ' Find the Max and Min Extents of the profile in order to scale it
            ProfFontScale = 0 'reset the slider
            ' Define the number of lines selected and create arrays
            NLines = 0
            ' Counts the filled selection slots; a slot above zero holds a line number. Later
            ' loops read SelSet(1) to SelSet(NLines), so the selected numbers are expected to sit
            ' in the first NLines slots, in drawing order from the downstream end.
            For CursorX = 1 To MaxSelections
                If SelSet(CursorX) > 0 Then NLines = NLines + 1
            Next CursorX
            If NLines = 0 And LastLineNo > 0 Then 'if none selected but model exists then use the first line
                LineNo = 1
                SelSet(1) = 1
                NLines = 1
                UpdateLinesInputGrid()
            End If
            ' XCord(k) is the running reach length at the end of the k-th selected line, and
            ' XCord(0) is the zero at the start of the first. Example: reaches 120 and 80 give 0,
            ' 120 and 200. Each line CursorX therefore spans XCord(CursorX - 1), its downstream
            ' end, to XCord(CursorX), its upstream end.
            ReDim XCord(NLines), YCord(NLines)
            ' Set horizontal length coordintes (XCord)
            XCord(0) = 0 ' First junction location is zero
            ' Each line starts where the previous one ended. The profile therefore reads as a
            ' continuous run with reach increasing in the upstream direction.
            For CursorX = 1 To NLines
                XCord(CursorX) = XCord(CursorX - 1) + ReachLengths(SelSet(CursorX))
            Next CursorX
            ' xMin2 starts at zero and xMax2 is the largest running length; with positive reach
            ' lengths this is simply XCord(NLines).
            xMax2 = 0 : xMin2 = XCord(0)
            For CursorX = 1 To NLines : If XCord(CursorX) > xMax2 Then xMax2 = XCord(CursorX)
            Next
            ' Sentinels that the first compared elevation replaces: yMin2 can only come down from
            ' 100000 and yMax2 only up from 0. If no selected line lowers yMin2 it stays above
            ' yMax2 and is reset to zero after the minimum sizes are applied.
            yMin2 = 100000 : yMax2 = 0
            ' Scratch values for the highest grade a pipe needs at each end: invert plus rise (or
            ' the MnPS fallback) plus MCV.
            Dim ChnBotpUls As Single = 0
            Dim MnPulsChn As Single = 0
            'Find the max and min elevations to include in the profile
            'Min Elevation =  least of the design and in inverts and the grnd surface too below
            ' Max Elevation = the highest Hg or Ground surface
            For CursorX = 1 To MaxSelections
                If SelSet(CursorX) > 0 Then
                    ' ConnectingScanIndex holds the line number of this slot and is also read by
                    ' the rise and crossing checks that follow.
                    ConnectingScanIndex = SelSet(CursorX)
                    ' The window bottom is the lowest of three inverts: the design downstream
                    ' invert, the upstream invert, and the downstream line's upstream invert. The
                    ' neighbour's invert counts only when the line has a downstream line (DnsLn
                    ' above zero) and that invert is nonzero, since zero is treated as blank.
                    If InvD(ConnectingScanIndex) < yMin2 Then yMin2 = InvD(ConnectingScanIndex)  'design invert elev
                    If InvU(ConnectingScanIndex) < yMin2 Then yMin2 = InvU(ConnectingScanIndex)    'ex invert elev
                    If InvU(DnsLn(ConnectingScanIndex)) < yMin2 And DnsLn(ConnectingScanIndex) > 0 And InvU(DnsLn(ConnectingScanIndex)) <> 0 Then yMin2 = InvU(DnsLn(ConnectingScanIndex))    'downstream ex invert line elev
                    ' The window top comes from the highest of the hydraulic grades at both ends
                    ' and the ground elevations at both ends. Water surface and ground therefore
                    ' always fit inside the window.
                    If HgUp(ConnectingScanIndex) > yMax2 Then yMax2 = HgUp(ConnectingScanIndex) ' hg up elev
                    If HgDn(ConnectingScanIndex) > yMax2 Then yMax2 = HgDn(ConnectingScanIndex) 'hg dn elev
                    If EndElevations(ConnectingScanIndex) > yMax2 Then yMax2 = EndElevations(ConnectingScanIndex) 'grnd surf elev
                    If GroundElevationDown(ConnectingScanIndex) > yMax2 Then yMax2 = GroundElevationDown(ConnectingScanIndex) 'design grnd surf elev
                    ' With a proposed surface loaded and ground display on, every stored surface
                    ' point of the line also widens the range. The loop starts at index 1 and
                    ' skips points whose station or elevation is zero, so unused trailing entries
                    ' never pull the minimum down to zero.
                    If SurfaceON = True And ProfGrndOn = True Then 'use tin surface profile to set Min and Max Elevations 
                        For ColumnIndex = 1 To MaxGndPts
                            If ProfileElevations(SelSet(CursorX), ColumnIndex) > 0 And ProfileStations(SelSet(CursorX), ColumnIndex) > 0 Then 'existing surface
                                If ProfileElevations(SelSet(CursorX), ColumnIndex) > yMax2 Then yMax2 = ProfileElevations(SelSet(CursorX), ColumnIndex)
                                If ProfileElevations(SelSet(CursorX), ColumnIndex) < yMin2 Then yMin2 = ProfileElevations(SelSet(CursorX), ColumnIndex)
                            End If
                        Next ColumnIndex
                    End If
                    ' The same widening is applied for the existing surface held in the Ex arrays.
                    ' Both surfaces can be on at once, and each can only extend the range.
                    If SurfaceONEx = True And ProfGrndOn = True Then 'use tin surface profile to set Min and Max Elevations 
                        For ColumnIndex = 1 To MaxGndPts
                            If ProfileElevationsEx(SelSet(CursorX), ColumnIndex) > 0 And ProfileStationsEx(SelSet(CursorX), ColumnIndex) > 0 Then 'existing surface
                                If ProfileElevationsEx(SelSet(CursorX), ColumnIndex) > yMax2 Then yMax2 = ProfileElevationsEx(SelSet(CursorX), ColumnIndex)
                                If ProfileElevationsEx(SelSet(CursorX), ColumnIndex) < yMin2 Then yMin2 = ProfileElevationsEx(SelSet(CursorX), ColumnIndex)
                            End If
                        Next ColumnIndex
                    End If

                End If
                ' A rise of zero marks an unsized line. MnPS divided by InchesPerFt is used in its
                ' place here and in every later drawing step, so an unsized pipe still gets a body
                ' of that height.
                If PRise(ConnectingScanIndex) = 0 Then
                    MnPulsChn = MnPS / InchesPerFt
                Else
                    MnPulsChn = PRise(ConnectingScanIndex)
                End If
                ' For every line type except channels (LType 3), the window must also hold the
                ' pipe top plus MCV at both ends. Example: InvD 100, rise 2 and MCV 3 need a top
                ' of at least 105, even when no grade reaches that high.
                If LType(ConnectingScanIndex) <> 3 Then 'added MnPulsChn for sloped inverts
                    ChnBotpUls = InvD(ConnectingScanIndex) + MnPulsChn + MCV   'Hg required to drain pipe (based on invDn)
                    If ChnBotpUls > yMax2 Then yMax2 = ChnBotpUls
                    ChnBotpUls = InvU(ConnectingScanIndex) + MnPulsChn + MCV  'only check the invup if its not the start of a chain - assume chains are done from down
                    If ChnBotpUls > yMax2 Then yMax2 = ChnBotpUls
                End If
                ' CrossConflict fills the shared Crossing record for this line. When all three
                ' conflict coordinates are nonzero, the window bottom is lowered to ConflictZ + Ht
                ' if that is lower, which brings the crossing into view.
                If Crossing.Exist = True Then 'added 36.01 to handle min and in utility crossings
                    CrossConflict(ConnectingScanIndex)
                    If Crossing.ConflictX <> 0 And Crossing.ConflictY <> 0 And Crossing.ConflictZ <> 0 Then
                        If (Crossing.ConflictZ + Crossing.Ht) < yMin2 Then yMin2 = Crossing.ConflictZ + Crossing.Ht
                    End If
                End If
            Next CursorX
            ' Minimum window size by unit system: at least 5 along and 3 up for metric, and 20 by
            ' 5 otherwise. This keeps a very short or shallow system from producing a tiny tick
            ' spacing.
            Select Case GoMetric
                Case True
                    If xMax2 < 5 Then xMax2 = 5
                    If yMax2 < 3 Then yMax2 = 3
                Case False
                    If xMax2 < 20 Then xMax2 = 20
                    If yMax2 < 5 Then yMax2 = 5
            End Select
            ' Keeps the range ordered when nothing lowered yMin2 from its sentinel, for example
            ' when no slot was selected.
            If yMin2 > yMax2 Then yMin2 = 0

            'Dynamically Set sclxy according to xMax and yMax.
            If UserScx > 0 Then
                ' A positive UserScx replaces the automatic horizontal spacing entirely; the table
                ' below runs only when UserScx is zero or negative.
                Scx = UserScx 'set to user value in "Profile Properties" dialogue 
            Else
                'ver 29.00,6/15/11 Change Sc values for English system - Rev 29.0012/7/12
                Select Case GoMetric
                    ' MCales is always True, so MCales = False evaluates to False and this branch
                    ' matches when GoMetric is False; the following Case True handles metric.
                    ' Select Case takes the first range that matches, so a value on a shared
                    ' boundary, such as exactly 50, falls into the lower band.
                    Case MCales = False 'v37.04 - added = False
                        ' Horizontal tick spacing chosen from the total length. In this branch
                        ' xMax2 is at least 20, so the first band always applies to short systems.
                        ' Example: xMax2 450 gives Scx 30. Values from 3000 to 5000 match the 400
                        ' band before the Is > 4000 test is reached, so only lengths above 5000
                        ' get 500.
                        Select Case xMax2
                            Case 5 To 50
                                Scx = 5
                            Case 50 To 150
                                Scx = 10
                            Case 150 To 300
                                Scx = 20
                            Case 300 To 400
                                Scx = 25 'added for v36.02
                            Case 400 To 500
                                Scx = 30
                            Case 500 To 600
                                Scx = 40
                            Case 600 To 700 'added 1/01/08
                                Scx = 50
                            Case 700 To 800
                                Scx = 60
                            Case 800 To 1500 'reset Scx for longer systems in Rev 30.00 added values and check for values for >1000 added 5/29/13
                                Scx = 100
                            Case 1500 To 3000
                                Scx = 200
                            Case 3000 To 5000
                                Scx = 400
                            Case Is > 4000
                                Scx = 500 'check added 1/01/08
                            Case Else
                                Scx = 10
                        End Select
                    ' Metric bands. The minimum xMax2 of 5 lands in the first band and gives Scx
                    ' 1; a length of 120 gives 10; anything above 800 gives 100.
                    Case True 'for SI units
                        Select Case xMax2
                            Case 1 To 5
                                Scx = 1
                            Case 5 To 15
                                Scx = 2
                            Case 15 To 50
                                Scx = 5
                            Case 50 To 200
                                Scx = 10
                            Case 200 To 400
                                Scx = 25 'added for v36.02
                            Case 400 To 800
                                Scx = 50
                            Case Is > 800
                                Scx = 100
                            Case Else
                                Scx = 5
                        End Select
                End Select
            End If
            ' Rounds xMax2 up to a whole multiple of Scx and always adds at least one spacing: 200
            ' with Scx 20 gives Fix(10) + 1 = 11 spacings, that is 220.
            xMax2 = (Fix(xMax2 / Scx) + 1) * Scx 'round off xMax2
            ' XTicks counts spacings, so XTicks + 1 tick marks are drawn along the bottom.
            ' Continuing the example, 220 / 20 gives 11.
            XTicks = CInt(Int(xMax2 / Scx)) ' Number of tick marks on the bottom (X) axis
            ' Right after the rounding, XTicks * Scx equals xMax2, so this normally adds one more
            ' spacing to xMax2 while XTicks stays the same: 220 becomes 240 with 11 ticks. The
            ' final horizontal window is rebuilt from BeginX, Scx and XTicks further down.
            If XTicks * Scx >= xMax2 Then xMax2 = xMax2 + Scx ' avoid  "Unspecified error" crash in Accuvardt

            'Set Y Axis Range
            If YTicks = 0 Then
                ' Always loops through here when no ticks (YTicks)
                YTicks = 6
                ' The Y scale is computed only while YTicks is zero. Once YTicks is set, later
                ' calls keep the same BeginY, Scy and tick count until YTicks is set back to zero.
                ' Metric profiles start the axis at the truncated minimum elevation.
                If GoMetric = True Then
                    BeginY = Fix(yMin2)
                Else
                    BeginY = CInt(yMin2 - 0.25 * (yMax2 - yMin2))
                    ' BeginY becomes the truncated minimum elevation less one, which leaves at
                    ' least a unit of room under the lowest point before the rounding below.
                    BeginY = Fix(yMin2) 'replaces line above
                    BeginY -= 1 ' subtracts 1
                    Dim Yrnd As Integer = CInt(BeginY)
                    'Rounds to nearest integer value
                    Yrnd = Fix(BeginY / 5) * 5 'round to nearest 5
                    ' Rounds toward zero to a multiple of 5. When that gives zero (BeginY between
                    ' -4 and 4), a multiple of 2 is used instead. Examples: yMin2 97.6 gives 97,
                    ' then 96, then 95. yMin2 3.2 gives 3, then 2; the multiple of 5 is 0, so the
                    ' result is 2.
                    If Yrnd = 0 Then Yrnd = Fix(BeginY / 2) * 2 'in case its already has a five, converts it to 2 
                    BeginY = Yrnd
                End If
                ' When LineNo is zero, the axis is forced to start at elevation zero whatever the
                ' computed minimum.
                If LineNo = 0 Then BeginY = 0 '20.02 - set to zero if inlet is selected
                ' Headroom above the highest point is 75 percent of the span from BeginY when
                ' profile leaders are shown, and 25 percent otherwise, which leaves space for the
                ' leader labels. Example: yMax2 120 and BeginY 95 give EndY 126.25, or 138.75 with
                ' leaders.
                If ProfLeadersOn = True Then
                    EndY = yMax2 + (yMax2 - BeginY) * 0.75
                Else
                    EndY = yMax2 + (yMax2 - BeginY) * 0.25
                End If
                ' Raw spacing for six ticks, truncated to a whole number: (126.25 - 95) / 6 = 5.2
                ' gives 5.
                Scy = Fix((EndY - BeginY) / YTicks)
                Select Case GoMetric
                    ' Case False, True covers both unit systems, so this block always runs when
                    ' the Y scale is being computed.
                    Case False, True
                        Dim Scyn As Single = Scy
                        ' Snaps the spacing down to the largest of 25, 20, 10, 5, 4, 2 or 1 whose
                        ' truncated multiple is not zero. The value 0.5 is the last resort, for a
                        ' span under six units. Examples: 37 gives 25, 5 gives 5, 3 gives 2, and 0
                        ' gives 0.5.
                        Scyn = Fix(Scy / 25) * 25 'round to nearest 25
                        If Scyn = 0 Then Scyn = Fix(Scy / 20) * 20
                        If Scyn = 0 Then Scyn = Fix(Scy / 10) * 10 'else round to nearest 10
                        If Scyn = 0 Then Scyn = Fix(Scy / 5) * 5
                        If Scyn = 0 Then Scyn = Fix(Scy / 4) * 4
                        If Scyn = 0 Then Scyn = Fix(Scy / 2) * 2
                        If Scyn = 0 Then Scyn = Fix(Scy)
                        If Scyn = 0 Then Scyn = 0.5
                        ' Tick count for the snapped spacing. The next test then adds one tick
                        ' when BeginY plus that many spacings stops short of EndY, and removes one
                        ' otherwise.
                        YTicks = (EndY - BeginY) / Scyn
                        'ensure EndY <= YCord Max is EndY would be higher than yMax2, otherwise subtract a tick
                        If BeginY + Scyn * YTicks < EndY Then YTicks = YTicks + 1 Else If BeginY + Scyn * YTicks >= EndY Then YTicks = YTicks - 1
                        ' A positive UserScy replaces the snapped spacing. The tick count stays
                        ' the one derived from the snapped value.
                        If UserScy > 0 Then Scy = UserScy Else Scy = Scyn 'set to user value in "Profile Properties" dialogue 
                        ' Aims for about 0.75 to 1.75 spacings of room below the lowest point. Too
                        ' much room moves BeginY up one tick and drops a tick; too little moves it
                        ' down one tick and adds one. Example: BeginY 95, Scy 5, yMin2 97.6. The
                        ' first test gives 103.75, which is above 97.6. The second gives 98.75,
                        ' which is at least 97.6. So BeginY becomes 90 and there is one more tick.
                        If BeginY + 1.75 * Scy <= yMin2 Then 'generally leave one spare tick below BeginY
                            BeginY = BeginY + Scy
                            YTicks = YTicks - 1
                        ElseIf BeginY + 0.75 * Scy >= yMin2 Then 'generally leave one spare tick below BeginY
                            BeginY = BeginY - Scy
                            YTicks = YTicks + 1
                        End If
                End Select
            End If
            ' Puts the axis top exactly on the last tick. This runs on every call, including when
            ' the Y block above was skipped, so EndY always agrees with BeginY, Scy and YTicks.
            EndY = BeginY + Scy * YTicks

            'For one line reset xMin and xMax
            If NLines = 1 Then
                ' For a single-line profile the axis normally starts at the line's downstream end,
                ' which is zero.
                BeginX = CInt(XCord(0)) ' Reach value (horizontal axis value) for start of profile
                ' When the line has a downstream line, the axis starts one spacing left of zero so
                ' a stub of that line can be drawn at negative reach. Ticks at negative reach get
                ' no number label.
                If DnsLn(SelSet(1)) > 0 Then 'reset the Begin X to beginning of downstream line
                    xMin2 = xMin2 - Scx
                    BeginX = CInt(xMin2)
                    XTicks = XTicks + 1 'reset addin one more tick to account for longer XTicks
                End If
                'check for lines downstream of the selected line and adjust for their length - if they go below the minimum
                'downstream line then adde another tick (added during Rev 30.00)
                For CursorX = SelSet(1) + 1 To LastLineNo
                    ' Only lines numbered after the selected line are searched, and only the first
                    ' one draining into it counts. If the axis ends within two spacings past the
                    ' line's upstream end, it is stretched to exactly two spacings so an upstream
                    ' stub fits. Example: XCord(1) 120, Scx 20 and xMax2 150 give xMax2 160 and
                    ' one more tick.
                    If DnsLn(CursorX) = SelSet(1) Then
                        If xMax2 <= XCord(1) + (2 * Scx) Then
                            XTicks = XTicks + 1
                            xMax2 = XCord(1) + (2 * Scx)
                        End If
                        Exit For
                    End If
                Next CursorX

                'reset BeginX to show main line in diversion
                If DivExist = True Then      'adds a diversion trib line if there is one (and remove a tick)
                    For CursorX = 1 To SelSet(1) - 1
                        If IsDiversion(CursorX) = True And DivMateLine(CursorX) = SelSet(1) Then
                            If xMax2 <= XCord(1) + (2 * Scx) Then
                            End If
                            Exit For 'use first instance of DivMateLine 
                        End If
                    Next CursorX
                End If

            Else 'for more than one line
                ' For a multi-line profile only the downstream extension applies; no room is added
                ' beyond the last selected line.
                BeginX = CInt(XCord(0)) ' Reach value (horizontal axis value) for start of profile
                If DnsLn(SelSet(1)) > 0 Then 'reset the Begin X to beginning of downstream line
                    xMin2 = xMin2 - Scx
                    BeginX = CInt(xMin2)
                    XTicks = XTicks + 1 'reset addin one more tick to account for longer XTicks
                End If
            End If

            'set profile scales
            yMax2 = BeginY + 1.15 * (Scy * YTicks)
            ' Final plot window around the axes. yMax2 leaves 15 percent of the axis height above
            ' the top tick. yMin2 sits 20 percent of it below BeginY, because the bracketed
            ' difference equals twice the axis height. Example: BeginY 90, Scy 5 and YTicks 7 give
            ' an axis height of 35, yMax2 130.25 and yMin2 83. The room below the axis is where
            ' the tick numbers, the axis title and the legend row are placed.
            yMin2 = BeginY - 0.1 * ((BeginY + 2 * (Scy * YTicks)) - BeginY)
            ' Horizontal margins of 10 percent of the axis length on each side, so xMax2 - xMin2
            ' is 1.2 times the axis length. Example: BeginX 0, Scx 20 and XTicks 11 give -22 to
            ' 242. Crossing widths later use Canvas2.Width / (xMax2 - xMin2) as pixels per reach
            ' unit.
            xMin2 = BeginX - 0.1 * (Scx * XTicks)
            xMax2 = BeginX + 1.1 * (Scx * XTicks)
            ' The window is copied to the Orig fields after every rescale. While IsEditingProfile
            ' is set, none of these values change here.
            OrigxMax = xMax2 : OrigxMin = xMin2 : OrigyMax = yMax2 : OrigyMin = yMin2
        End If 'for IsEditingProfile 
        ' Runs on every call, in editing mode too, unless ImMovingProfLdr or LeaderLabEdited is
        ' set.
        If ImMovingProfLdr = False And LeaderLabEdited = False Then ProfLeaderCoords()

        'define the profile Border

        Canvas2.Children.Clear()
        '========================================================================
        'make sure a Line/Inlet is selected and allow a Design Link for the selected line
        If LastLineNo = 0 Then Exit Sub 'do nothing if no Lines are present
        ' The buttons follow LineNo, the current line, not the selection. A channel (LType 3)
        ' disables the redesign and size buttons and relabels the rim button as depth; any other
        ' type restores them.
        If LType(LineNo) = 3 Then 'if the selected line is a channel, turn off the design links
            ButIRedesign.IsEnabled = False
            ButIRim.ToolTip = "Selects Channel Depth"
            ButIRim.Content = "Depth"
            ButISize.IsEnabled = False
        Else
            ButIRedesign.IsEnabled = True
            ButIRim.ToolTip = "Selects Junction Rim Elevation"
            ButIRim.Content = "Rim"
            ButISize.IsEnabled = True
        End If
        '=========================================================================

        ' Draw the grid (optional)
        Dim Path As Shapes.Path 'used for Grid
        ' Assigned so legend is never Nothing here. Each text item below still creates its own
        ' Label.
        legend = New System.Windows.Controls.Label
        ' Optional grid of light horizontal lines that subdivide each Y spacing. AddTicks is twice
        ' Scy, halved when above 10, set to 5 when 10 or more, and raised to 2 when under 2.
        ' Examples: Scy 5 gives 10 and then 5 lines per spacing; Scy 2 gives 4; Scy 0.5 gives 2.
        If ProfIntLinesOn = True Then
            Path = New Shapes.Path 'grid pattern
            sData = ""
            Path.Stroke = Brushes.LightGray
            Path.StrokeThickness = 1
            Path.IsHitTestVisible = False 'keeps hand cursor from occuring during grid line mouse overs added for rev 32.00
            Dim AddTicks As Single
            Dim RX As Single
            AddTicks = CInt(Scy * 2)
            If AddTicks > 10 Then AddTicks = AddTicks / 2 'reduce tick number for horizontal axis
            If AddTicks >= 10 Then AddTicks = 5
            If AddTicks < 2 Then AddTicks = 2
            ' CurrentX, CurrentY, MainMod.EndX and MainMod.EndY are shared scratch coordinates
            ' used by every drawing step. Each step sets them before use and leaves them changed
            ' afterwards, and some later steps continue from values an earlier step left behind.
            CurrentX = XCanvas2(BeginX)
            MainMod.EndX = XCanvas2(BeginX + XTicks * Scx) ' End of the plot
            ' For each spacing, RX steps by 1 / AddTicks from just above one tick up to the next,
            ' so the top subdivision of each spacing lands exactly on the next tick line.
            For CursorX = 0 To YTicks - 1
                RX = CursorX
                For ColumnIndex = 1 To AddTicks
                    ' AddTicks = number of vertical ticks
                    RX = RX + 1 / AddTicks
                    CurrentY = YCanvas2(BeginY + RX * Scy)
                    MainMod.EndY = CurrentY ' The points on the line are on the same horizontall plane.
                    ' Numbers are written with the invariant culture so Geometry.Parse always sees
                    ' a point as the decimal mark and commas only as coordinate separators,
                    ' whatever the user's locale.
                    sData = sData + " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                Next
            Next
            ' All grid lines go into one Path as separate move-and-line subpaths, so the grid is a
            ' single canvas child rather than one element per line.
            Path.Data = Geometry.Parse(sData)
            Canvas2.Children.Add(Path)
        End If
        ' Insert the Tick Marks
        Dim XPos As Single = 0
        ' A new Path for the X ticks and frame sides. Hit testing is off so pointer moves over
        ' these lines do not interfere with the clickable line shapes.
        Path = New Shapes.Path
        sData = ""
        Path.Stroke = Brushes.DarkSlateGray
        Path.StrokeThickness = 1
        Path.IsHitTestVisible = False 'keeps hand cursor from occuring during hg mouse overs added for rev 32.00
        ' X axis ticks from 0 to XTicks inclusive. Each tick's vertical line spans BeginY to EndY.
        ' Only the first and last are always drawn, and they form the sides of the frame; the rest
        ' appear when ProfVertLinesOn is set.
        For CursorX = 0 To XTicks
            CurrentX = XCanvas2(BeginX + CursorX * Scx)
            CurrentY = YCanvas2(BeginY)
            MainMod.EndX = CurrentX
            MainMod.EndY = YCanvas2(EndY)
            If ProfVertLinesOn = True Or CursorX = 0 Or CursorX = XTicks Then 'draw all vertiacal lines if ProfVertLinesOn =true or just draw 1st and last
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) ' added M to avoid line between tick marks
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            End If
            legend = New System.Windows.Controls.Label
            ' Reach value under the tick. Negative values, from the extra spacing left of zero for
            ' a downstream stub, are left unlabelled. Format "0" rounds to whole units.
            XPos = BeginX + CursorX * Scx
            If XPos >= 0 Then
                legend.Content = Format(XPos, "0")
                legend.Foreground = System.Windows.Media.Brushes.Black
                legend.FontFamily = New FontFamily("Arial")
                legend.FontSize = DefaultFontSize
                ' Measuring with unlimited space gives the label's natural size. That size is then
                ' used to centre the label under its tick, with its top on the axis line.
                legend.Measure(New System.Windows.Size(Double.PositiveInfinity, _
                                        Double.PositiveInfinity))
                ExtentSize = legend.DesiredSize
                Canvas.SetLeft(legend, CurrentX - (0.5 * ExtentSize.Width))
                Canvas.SetTop(legend, CurrentY)
                Canvas2.Children.Add(legend)
            End If
        Next CursorX
        Path.Data = Geometry.Parse(sData)
        Canvas2.Children.Add(Path)

        'Add X axis label
        legend = New System.Windows.Controls.Label
        ' Axis title centred under the midpoint of the axis, one label height below the tick
        ' numbers, using the UnitFeet text.
        legend.Content = "Reach (" & UnitFeet & ")"
        legend.Foreground = System.Windows.Media.Brushes.Black
        legend.FontFamily = New FontFamily("Arial")
        legend.FontSize = DefaultFontSize
        legend.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ExtentSize = legend.DesiredSize
        CurrentX = XCanvas2(BeginX + XTicks * Scx * 0.5)
        CurrentY = YCanvas2(BeginY)
        Canvas.SetLeft(legend, CurrentX - (0.5 * ExtentSize.Width))
        Canvas.SetTop(legend, CurrentY + (1 * ExtentSize.Height))
        Canvas2.Children.Add(legend)

        ' Insert the Y ticks
        Dim YPos As Single = 0
        ' YPos is +1 or -1 and multiplies the overhang of each horizontal tick line, which is 1
        ' percent of the canvas width. With ProfReversed the overhang direction flips, and the
        ' labels below swap sides to match.
        If ProfReversed = True Then  'This is used to reverse the profile with the down stream side on the right 
            YPos = -1
        Else
            YPos = 1
        End If
        Path = New Shapes.Path
        sData = ""
        Path.Stroke = Brushes.DarkSlateGray
        Path.StrokeThickness = 1
        Path.IsHitTestVisible = False 'keeps hand cursor from occuring during hg mouse overs added for rev 32.00
        ' Each Y tick is one horizontal line across the full axis width plus a number label at
        ' both ends, so elevations can be read on either side of the plot.
        For TickY As Integer = 0 To YTicks
            CurrentX = XCanvas2(BeginX) - Canvas2.Width * 0.01 * YPos
            MainMod.EndX = XCanvas2(BeginX + XTicks * Scx) + Canvas2.Width * 0.01 * YPos
            CurrentY = YCanvas2(BeginY + TickY * Scy)
            MainMod.EndY = CurrentY
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) ' added M to avoid line between tick marks
            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            legend = New System.Windows.Controls.Label
            ' The elevation is truncated to two decimals before formatting with UnitFormat, so
            ' 97.456 is passed on as 97.45.
            legend.Content = Format(Fix((BeginY + TickY * Scy) * 100) / 100, UnitFormat)
            legend.Foreground = System.Windows.Media.Brushes.Black
            legend.FontFamily = New FontFamily("Arial")
            legend.FontSize = DefaultFontSize
            legend.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ExtentSize = legend.DesiredSize
            If ProfReversed = True Then
                Canvas.SetLeft(legend, CurrentX + Canvas2.Width * 0.01)
            Else
                Canvas.SetLeft(legend, CurrentX - 1.2 * ExtentSize.Width)
            End If
            ' The label is centred vertically on its tick by moving it up half its own height.
            Canvas.SetTop(legend, CurrentY - (0.5 * ExtentSize.Height))
            Canvas2.Children.Add(legend)
            legend = New System.Windows.Controls.Label
            legend.Content = Format(Fix((BeginY + TickY * Scy) * 100) / 100, UnitFormat)
            legend.Foreground = System.Windows.Media.Brushes.Black
            legend.FontFamily = New FontFamily("Arial")
            legend.FontSize = DefaultFontSize
            legend.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ExtentSize = legend.DesiredSize
            If ProfReversed = True Then
                Canvas.SetLeft(legend, MainMod.EndX - 1.2 * ExtentSize.Width)
            Else
                Canvas.SetLeft(legend, MainMod.EndX + Canvas2.Width * 0.01)
            End If
            Canvas.SetTop(legend, CurrentY - (0.5 * ExtentSize.Height))
            Canvas2.Children.Add(legend)
        Next TickY
        Path.Data = Geometry.Parse(sData)
        Canvas2.Children.Add(Path)

        'Add the Y axis Label
        legend = New System.Windows.Controls.Label
        ' Elevation axis title at the first end, raised 1.5 label heights above the top tick so it
        ' clears the top number.
        legend.Content = "Elev (" & UnitFeet & ")"
        legend.Foreground = System.Windows.Media.Brushes.Black
        legend.FontFamily = New FontFamily("Arial")
        legend.FontSize = DefaultFontSize
        legend.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ExtentSize = legend.DesiredSize
        CurrentX = XCanvas2(BeginX) - Canvas2.Width * 0.01 * YPos
        CurrentY = YCanvas2(EndY)
        If ProfReversed = True Then
            Canvas.SetLeft(legend, CurrentX + Canvas2.Width * 0.01)
        Else
            Canvas.SetLeft(legend, CurrentX - (1.1 * ExtentSize.Width))
        End If
        Canvas.SetTop(legend, CurrentY - (1.5 * ExtentSize.Height))
        Canvas2.Children.Add(legend)

        ' Second copy of the title for the other end. Its horizontal offsets are the mirror of the
        ' first copy's, so the two titles frame the plot symmetrically.
        legend = New System.Windows.Controls.Label
        legend.Content = "Elev (" & UnitFeet & ")"
        legend.Foreground = System.Windows.Media.Brushes.Black
        legend.FontFamily = New FontFamily("Arial")
        legend.FontSize = DefaultFontSize
        legend.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ExtentSize = legend.DesiredSize
        CurrentX = XCanvas2(BeginX + XTicks * Scx) + Canvas2.Width * 0.01 * YPos
        CurrentY = YCanvas2(EndY)
        If ProfReversed = True Then
            Canvas.SetLeft(legend, CurrentX - (1.1 * ExtentSize.Width))
        Else
            Canvas.SetLeft(legend, CurrentX + Canvas2.Width * 0.01)
        End If
        Canvas.SetTop(legend, CurrentY - (1.5 * ExtentSize.Height))
        Canvas2.Children.Add(legend)

        'Draw The Inlet Lines
        Dim RlcDn As Single 'Length of inlet line (normal to original surface grade)
        Dim RlcUp As Single 'Length of the upstream offset of the line
        Dim InvDn As Single 'invert of the downstream line 
        Dim HalfWidth As Single 'Distance from center line to crown
        Dim HvU As Single 'grade elevation at the upstream end
        Dim HvD As Single 'elevation used for the junction label
        ' HalfWidth is a fixed structure dimension per unit system. It sets the depth of the base
        ' drawn under each structure, and twice it is the drawn width of a weir inlet (type 7).
        If GoMetric = True Then
            HalfWidth = 0.18 'units are meters
        Else
            HalfWidth = 0.5  'units are feet
        End If
        ' Rise of the first selected line, with the MnPS fallback. It is used for the start
        ' structure's fallback grade and for the first junction label height.
        Dim PRpls As Single = 0 'pipe rise of pulse chamber
        ' AdjHd and AdjHU are integers, so the shown stub lengths are whole reach units after CInt
        ' rounding.
        Dim AdjHd As Integer = 0 'length of the downstream line shown
        Dim AdjHU As Integer = 0 'length of the upstream line shown
        ' PRpls is reassigned per line in the main loop and again in the single-line stub section,
        ' so its value always belongs to the line currently being drawn.
        If PRise(SelSet(1)) = 0 Then
            PRpls = MnPS / InchesPerFt
        Else
            PRpls = PRise(SelSet(1))
        End If
        ' RlcDn is the half-width of the structure at the profile's start: HalfWidth for a weir
        ' (type 7), zero for type 8, and otherwise half of DStrLen, or three quarters of it when
        ' the downstream line's span is at least DStrLen. Example: DStrLen 4 and PSpan 5 give 3.
        Select Case Inltype(DnsLn(SelSet(1)))
            Case 7 ' Weir inlet
                RlcDn = HalfWidth
            Case 8 'Null inlet
                RlcDn = 0
            Case Else
                RlcDn = DStrLen * 0.5
                If PSpan(DnsLn(SelSet(1))) >= DStrLen Then RlcDn = DStrLen * 0.75
        End Select
        ' HvU here is the top of the start structure. Without a downstream ground elevation it is
        ' MCV + InvD + rise. A line with no downstream line uses its own downstream ground.
        ' Otherwise the downstream line's upstream ground is used, falling back to the selected
        ' line's own when that is zero.
        If GroundElevationDown(SelSet(1)) = 0 Then
            HvU = MCV + InvD(SelSet(1)) + PRpls
        Else
            If DnsLn(SelSet(1)) = 0 Then
                HvU = GroundElevationDown(SelSet(1))
            Else
                HvU = EndElevations(DnsLn(SelSet(1)))
                If HvU = 0 Then HvU = GroundElevationDown(SelSet(1))
            End If
        End If
        ' The start structure is drawn only when there is a downstream line and that line's inlet
        ' is not type 8.
        If DnsLn(SelSet(1)) <> 0 And Inltype(DnsLn(SelSet(1))) <> 8 Then
            Dim Polyline As New System.Windows.Shapes.Path 'inlet polyline
            sData = ""
            ' In 3D mode the structure is filled with ProfMHBrush for DStrType "Cir" and light
            ' gray otherwise; in flat mode it is stroked and filled with LineColor.
            If Prof3DOn = True Then
                Polyline.Stroke = System.Windows.Media.Brushes.Gray
                If DStrType = "Cir" Then 'mossy pipe - Set to gray
                    Polyline.Fill = ProfMHBrush 'v37.03
                Else
                    Polyline.Fill = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                End If
                Polyline.StrokeThickness = 1
            Else
                Polyline.Stroke = LineColor
                Polyline.StrokeThickness = 2
                Polyline.Fill = LineColor
            End If
            ' The base spans RlcDn either side of zero.
            CurrentX = XCanvas2(XCord(0) - (RlcDn))
            MainMod.EndX = XCanvas2(XCord(0) + (RlcDn))
            ' Base top is the downstream line's upstream invert, or the selected line's downstream
            ' invert when that is zero. Except for weirs, it is then lowered to the lowest
            ' downstream invert among later-numbered lines draining into the same structure, so
            ' the structure reaches the deepest connecting pipe.
            InvDn = InvU(DnsLn(SelSet(1))) 'set the invert to the InvU of the selected line u/s
            If InvDn = 0 Then InvDn = InvD(SelSet(1))   'if InvU is 0 or blank then inllet is on a chain
            If Inltype(DnsLn(SelSet(1))) <> 7 Then
                For ConnectingScanIndex = DnsLn(SelSet(1)) + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = DnsLn(SelSet(1)) Then
                        If InvD(ConnectingScanIndex) < InvDn Then InvDn = InvD(ConnectingScanIndex)
                    End If
                Next
            End If
            ' Outline drawn as M, V, H, V, H: down by HalfWidth, across, up, and back. This gives
            ' the base rectangle below the invert. A weir does not add this base and keeps only
            ' the body drawn next.
            CurrentY = YCanvas2(InvDn)
            MainMod.EndY = YCanvas2(InvDn - (HalfWidth))
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
            Polyline.Data = Geometry.Parse(sData)
            ' The body is drawn next as a separate path with its own styling, so the base and body
            ' can be filled differently in 3D.
            If Inltype(DnsLn(SelSet(1))) <> 7 Then Canvas2.Children.Add(Polyline)
            'create a smaller polyline for weir
            Dim Polyline2 As New System.Windows.Shapes.Path 'smaller inlet polyline
            If Prof3DOn = True Then
                Polyline2.Stroke = System.Windows.Media.Brushes.Gray
                If DStrType = "Cir" And Inltype(DnsLn(SelSet(1))) <> 7 Then 'mossy pipe - Set to gray
                    Polyline2.Fill = ProfMHBrush
                Else
                    Polyline2.Fill = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(232, 232, 232))
                End If
                Polyline2.StrokeThickness = 1
            Else
                Polyline2.Stroke = LineColor
                Polyline2.StrokeThickness = 2
            End If
            ' Body extent. For a weir it runs from two RlcDn (that is, two HalfWidth) left of zero
            ' up to zero, so it sits just downstream of the junction; other structures reuse the
            ' base's span. CurrentY still holds the base top from the outline above, and the body
            ' rises from there to HvU.
            If Inltype(DnsLn(SelSet(1))) = 7 Then
                CurrentX = XCanvas2(XCord(0) - (2 * RlcDn)) 'change to reduced polyline
                MainMod.EndX = XCanvas2(XCord(0) - (0 * RlcDn))
            Else
                CurrentX = XCanvas2((XCord(0) - (RlcDn))) 'don't change polyline 
                MainMod.EndX = XCanvas2(XCord(0) + (RlcDn))
            End If
            sData = ""
            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            MainMod.EndY = YCanvas2(HvU)
            sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
            sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
            Polyline2.Data = Geometry.Parse(sData)
            Canvas2.Children.Add(Polyline2)
        End If
        'Draw Line/Inlet Junction Label
        HvD = HvU
        ' The junction label sits at least 1.5 rises above the downstream invert, so a low grade
        ' does not put the label inside the pipe. Example: InvD 100 and rise 2 give at least 103.
        ' Index zero marks the start junction.
        If HvD < InvD(SelSet(1)) + PRpls * 1.5 Then
            HvD = InvD(SelSet(1)) + PRpls * 1.5
        End If
        ' Label for the start junction, placed before the per-line loop so the line shapes drawn
        ' afterwards sit above it.
        DrawProfileJunctLabel(0, HvD)

        ' Vert scales the rise into the drawn width of the 3D end ellipses. It and RlcDn are reset
        ' for each line below.
        Dim Vert As Single = 0.3 'multiplier to increase or reduce the vertical change in an offset line
        ' Set per line in the 3D ground step. The single-line downstream channel stub reads it
        ' after the loop body has set it.
        Dim OnlyOneStreet As Boolean = False
        'begin the for loop for all other lines
        For CursorX = 1 To NLines 'begin For 1 To Nlines loop
            ' For each selected line, RlcDn is the half-width of the structure at its downstream
            ' end; types 7 and 8 take none.
            Select Case Inltype(DnsLn(SelSet(CursorX)))
                Case 7 ' Weir inlet
                    RlcDn = 0 'travel width to the downstream line
                    Vert = 0.1 'reduce the vertical depth for weir
                Case 8 'Null inlet
                    RlcDn = 0 'travel width to the downstream line
                    Vert = 0.1 'reduce the vertical depth for weir
                Case Else 'all other inlet types
                    RlcDn = DStrLen * 0.5
                    If PSpan(DnsLn(SelSet(CursorX))) >= DStrLen Then RlcDn = DStrLen * 0.75    'if PspanDn > DStrLen then increase RlcDn
                    Vert = 0.3
            End Select
            ' RlcUp is the half-width at this line's upstream structure, and a weir uses its rise
            ' as the length. Because this Select runs second, the Vert it sets is the value that
            ' remains.
            Select Case Inltype(SelSet(CursorX)) 'Code added here to adjust the upstream point of the offset line
                Case 8
                    RlcUp = 0 'pt same as the line
                    Vert = 0.1
                Case 7 'weir inlet
                    RlcUp = PRise(SelSet(CursorX)) 'full length of the weir
                    Vert = 0.1
                Case Else
                    RlcUp = DStrLen * 0.5
                    If PSpan(SelSet(CursorX)) >= DStrLen Then RlcUp = DStrLen * 0.75    'if PSpan > DStrLen then increase RlcUp
                    Vert = 0.3
            End Select

            ' Rise of this line with the MnPS fallback, used for the grades, ellipses, pipe body
            ' and labels of this iteration.
            If PRise(SelSet(CursorX)) = 0 Then
                PRpls = MnPS / InchesPerFt
            Else
                PRpls = PRise(SelSet(CursorX))
            End If
            ' Upstream and downstream ground grades. Each falls back to MCV plus invert plus rise
            ' when the stored elevation is zero.
            If EndElevations(SelSet(CursorX)) = 0 Then 'selected Line Upstream Grade
                HvU = MCV + InvU(SelSet(CursorX)) + PRpls
            Else
                HvU = EndElevations(SelSet(CursorX))
            End If

            Dim HvDn As Single 'selected Line Downstream Grade
            If GroundElevationDown(SelSet(CursorX)) = 0 Then 'selected Line Downdtream Grade
                HvDn = MCV + InvD(SelSet(CursorX)) + PRpls
            Else
                HvDn = GroundElevationDown(SelSet(CursorX))
            End If
            Dim LineDash As New Shapes.Path 'Dash Array used (may not be needed)
            ' A fallback at either end draws this line's ground dashed, marking it as derived
            ' rather than entered.
            If GroundElevationDown(SelSet(CursorX)) = 0 Or EndElevations(SelSet(CursorX)) = 0 Then LineDash.StrokeDashArray = LineDashArray

            'draw the grnd surface 
            'Draw the Ground Surface Polyline if ProfGrndOn = True (otherwise just draw the Hgs and PRises)
            sData = ""
            ' In 3D with ground display, the ground is a filled band (channel or embankment brush)
            ' with no outline. Otherwise it is a thick translucent dark green line.
            If Prof3DOn = True And ProfGrndOn = True Then
                If LType(SelSet(CursorX)) = 3 Then
                    LineDash.Fill = ChnlBrushProf
                    LineDash.Opacity = 0.9
                Else
                    LineDash.Fill = EmbankBrush ' darkolivegreen
                    LineDash.Opacity = 0.8
                End If
                LineDash.StrokeThickness = 0
            Else
                LineDash.Stroke = Brushes.DarkGreen
                LineDash.StrokeThickness = 4
                LineDash.Opacity = 0.7
            End If
            'draw a tin surface if it exists
            If SurfaceONEx = True Then  'draws underneath proposed surface
                ' The existing surface is drawn first, so the proposed ground paints over it.
                ' Stations are offsets from the line's downstream end, and the walk stops at the
                ' first point whose station and elevation are both zero.
                Dim TinLineDash As New Shapes.Path 'Dash Array used (may not be needed)
                TinLineDash.StrokeDashArray = LineDashArray
                Dim sDataEx As String = ""
                TinLineDash.Stroke = TINColorEx
                TinLineDash.StrokeThickness = 2
                TinLineDash.Opacity = 0.8
                CurrentX = XCanvas2(XCord(CursorX - 1))
                ' Y is shifted down by half the stroke so the line's top edge, not its centre,
                ' sits on the elevation.
                CurrentY = YCanvas2(ProfileElevationsEx(SelSet(CursorX), 0)) + (TinLineDash.StrokeThickness * 0.5)
                sDataEx = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                For ConnectingScanIndex = 1 To MaxGndPts
                    If ProfileStationsEx(SelSet(CursorX), ConnectingScanIndex) = 0 And ProfileElevationsEx(SelSet(CursorX), ConnectingScanIndex) = 0 Then Exit For 'avoids lines when grnd surface width > the pipe runs creating false lines within surface
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1) + ProfileStationsEx(SelSet(CursorX), ConnectingScanIndex))
                    MainMod.EndY = YCanvas2(ProfileElevationsEx(SelSet(CursorX), ConnectingScanIndex)) + (TinLineDash.StrokeThickness * 0.5)
                    sDataEx = sDataEx & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                Next ConnectingScanIndex
                TinLineDash.Data = Geometry.Parse(sDataEx)
                Canvas2.Children.Add(TinLineDash)
            End If ' end of Sat Surface data

            'or draw a suface gradient if no terrain is entered
            'Draw the Hgs on each side of the Line(and the PRISE as long as ProfGrndOn = True)
            If SurfaceON = False Then
                ' Without a proposed surface the ground is a straight line from HvDn at the
                ' downstream structure face to HvU at the upstream face. Example: ends at 0 and
                ' 120 with RlcDn and RlcUp of 2 run it from 2 to 118; a weir runs it to the full
                ' upstream end.
                If DnsLn(SelSet(CursorX)) = 0 Then
                    CurrentX = XCanvas2(XCord(CursorX - 1))
                Else
                    CurrentX = XCanvas2(XCord(CursorX - 1) + RlcDn)
                End If
                ' The half-stroke shift keeps the band's upper edge on the grade, matching the
                ' surface paths.
                CurrentY = YCanvas2(HvDn) + LineDash.StrokeThickness * 0.5
                If Inltype(SelSet(CursorX)) = 7 Then      'adjusts the distance down to the weir crest
                    MainMod.EndX = XCanvas2(XCord(CursorX)) 'keep pipe extent the same as other lines for weir
                Else
                    MainMod.EndX = XCanvas2(XCord(CursorX) - RlcUp) 'change the pipe for other inlet
                End If
                MainMod.EndY = YCanvas2(HvU) + LineDash.StrokeThickness * 0.5 'HvU is the elevation of the line pipe (used for all lines)
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            Else  'Draw the NRCS Surface Polyline (which should be entered from the right hand side)
                ' The proposed surface is walked the same way as the existing one, starting at
                ' point 0 and stopping at the first all-zero point.
                CurrentX = XCanvas2(XCord(CursorX - 1))
                CurrentY = YCanvas2(ProfileElevations(SelSet(CursorX), 0)) + LineDash.StrokeThickness * 0.5
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                For ConnectingScanIndex = 1 To MaxGndPts
                    If ProfileStations(SelSet(CursorX), ConnectingScanIndex) = 0 And ProfileElevations(SelSet(CursorX), ConnectingScanIndex) = 0 Then Exit For 'avoids lines when grnd surface width > the pipe runs creating false lines within surface
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1) + ProfileStations(SelSet(CursorX), ConnectingScanIndex))
                    MainMod.EndY = YCanvas2(ProfileElevations(SelSet(CursorX), ConnectingScanIndex)) + LineDash.StrokeThickness * 0.5
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                Next ConnectingScanIndex
                ' For a channel, a thin dashed line also marks invert plus rise from the
                ' downstream face to the upstream face. For a weir it stops two HalfWidth short of
                ' the upstream end.
                If LType(SelSet(CursorX)) = 3 Then 'added this section for NAg chanels 11.04
                    'borrowed/changed from the "ChannelPoly" code for streets
                    Dim LCULDrop As String = ""
                    Dim ChannelSectPoly As New Shapes.Path 'used to draw NRCS channel
                    ChannelSectPoly.Stroke = Brushes.DarkGreen
                    ChannelSectPoly.StrokeThickness = 1
                    ChannelSectPoly.StrokeDashArray = LineDashArray
                    If DnsLn(SelSet(CursorX)) = 0 Then
                        CurrentX = XCanvas2(XCord(CursorX - 1))
                    Else
                        CurrentX = XCanvas2(XCord(CursorX - 1) + RlcDn)
                    End If
                    CurrentY = YCanvas2(InvD(SelSet(CursorX)) + PRpls)
                    If Inltype(SelSet(CursorX)) = 7 Then      'adjusts the distance down to the weir crest
                        MainMod.EndX = XCanvas2(XCord(CursorX) - (HalfWidth * 2)) 'keep pipe extent the same as other lines for weir
                    Else
                        MainMod.EndX = XCanvas2(XCord(CursorX) - RlcUp) 'change the pipe for other inlet
                    End If
                    MainMod.EndY = YCanvas2(InvU(SelSet(CursorX)) + PRpls)
                    LCULDrop = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    LCULDrop = LCULDrop & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    ChannelSectPoly.Data = Geometry.Parse(LCULDrop)
                    Canvas2.Children.Add(ChannelSectPoly)
                End If
            End If '(SurfaceON=True)
            ' 3D ground band. From its last point the path drops to just below the pipe top at the
            ' upstream end, crosses to the downstream end, and returns to its first point, so the
            ' fill covers the soil between ground and pipe. The pixel offsets of 1, 2 and 8 keep a
            ' sliver between the band and the pipe.
            If Prof3DOn = True And ProfGrndOn = True Then
                OnlyOneStreet = False 'used to identify breaks on the profile when both street sides are shown
                ' OnlyOneStreet is set when this non-channel line drains into a channel and some
                ' later-numbered channel drains into this line. Exit For leaves
                ' ConnectingScanIndex on that channel, and its downstream invert then sets the
                ' band's upstream bottom.
                If LType(SelSet(CursorX)) <> 3 And LType(DnsLn(SelSet(CursorX))) = 3 Then
                    For ConnectingScanIndex = SelSet(CursorX) + 1 To LastLineNo
                        If DnsLn(ConnectingScanIndex) = SelSet(CursorX) And LType(ConnectingScanIndex) = 3 Then
                            OnlyOneStreet = True
                            Exit For
                        End If
                    Next
                End If
                'Draw point where the pipe leaves the ground line
                'v36.01 - For the channel condition the upper limit was increased (sampe for its existing downstream line)
                If LType(SelSet(CursorX)) = 3 Then
                    ' For a channel the band stops one pixel under the upstream invert, because a
                    ' channel has no crown to stop at.
                    MainMod.EndY = YCanvas2(InvU(SelSet(CursorX))) + 1 ' gives pipe a slight width (between Rect and ground line) 
                Else 'v150
                    If OnlyOneStreet = True Then
                        MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex)) + 8 'makes the width almost to Grnd  (last line for chan- score 65)
                    Else
                        MainMod.EndY = YCanvas2(InvU(SelSet(CursorX)) + PRise(SelSet(CursorX))) + 2 'gives the pipe slight width at the bottom of pipe to the grnd line
                    End If
                End If
                ' MainMod.EndX still holds the last ground point, so this drop is vertical at the
                ' upstream end.
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                ' CurrentX and CurrentY hold the first point of the ground path, so the return
                ' edge and the closing segment end where the band began.
                MainMod.EndX = CurrentX
                ' Keep the top of the hole in the ground at the invert of the pipe for confirmation of invert
                If LType(SelSet(CursorX)) = 3 Then
                    MainMod.EndY = YCanvas2(InvD(SelSet(CursorX))) + 1 '+1 just gives pipe a faint slight width that matches the ExBot line
                Else
                    If OnlyOneStreet = True Then
                        MainMod.EndY = YCanvas2(InvU(DnsLn(SelSet(CursorX)))) + 8 '(final chainline = 65)
                    Else
                        MainMod.EndY = YCanvas2(InvD(SelSet(CursorX)) + PRise(SelSet(CursorX))) + 2 'ver 25.00
                    End If
                End If
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                'back to the starting point (CurrentX,CurrentY)
                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            End If
            LineDash.Data = Geometry.Parse(sData)
            Canvas2.Children.Add(LineDash)

            ' Draw the lines (and hgs) (all lines)
            Dim LineTRCV As New Shapes.Path
            LineTRCV.Name = "Line" + Format(SelSet(CursorX), "000")
            If NLines > 1 Then LineTRCV.Cursor = Cursors.Hand  'lets the user know a line can be changed
            ' Dashed body for an unsized line that is drawn with the MnPS fallback rise.
            If PRise(SelSet(CursorX)) = 0 Then LineTRCV.StrokeDashArray = LineDashArray

            ' Structure at the upstream end of the line, shaped according to its inlet type.
            Select Case Inltype(SelSet(CursorX)) 'v35.05 rewritten so virtual upstream lines drew Hg line.
                ' Weir: a box from two HalfWidth left of the upstream end to the end itself, from
                ' the invert up to HvU. It is lifted by the stroke thickness so the thick outline
                ' stays inside the image extent.
                Case 7 'v30 rewritten weir inlet code 
                    Dim PolyLine7 As Shapes.Path
                    PolyLine7 = New System.Windows.Shapes.Path
                    PolyLine7.Name = "Line" + Format(SelSet(CursorX), "000")
                    PolyLine7.ToolTip = "Line " & Format(SelSet(CursorX), "0") & " - " & GetInletName(Inltype(SelSet(CursorX)))
                    If WeirOvertop(SelSet(CursorX)) = 1 Then PolyLine7.ToolTip = PolyLine7.ToolTip & " w/ Overflow Weir"
                    If NLines > 1 Then PolyLine7.Cursor = Cursors.Hand  'lets the user know a line can be changed
                    sData = ""
                    If Prof3DOn = True Then
                        PolyLine7.Stroke = Brushes.Gray
                        PolyLine7.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                        PolyLine7.StrokeThickness = 1
                    Else
                        PolyLine7.Stroke = LineColor
                        PolyLine7.StrokeThickness = 2
                    End If
                    ' In multi-line views the current line's structure is filled dark red and
                    ' semi-transparent, so it stands out from the others.
                    If NLines > 1 And LineNo = SelSet(CursorX) Then
                        PolyLine7.Fill = Brushes.DarkRed
                        PolyLine7.Opacity = 0.75
                    End If
                    CurrentX = XCanvas2((XCord(CursorX) - 2 * (HalfWidth))) 'used this version because there is no elbow
                    CurrentY = YCanvas2(InvU(SelSet(CursorX))) - PolyLine7.StrokeThickness 'used to keep thick weir line from image extent increasing
                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    MainMod.EndY = YCanvas2(HvU)
                    sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    MainMod.EndX = XCanvas2(XCord(CursorX)) 'No elbow W/O
                    sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                    CurrentY = YCanvas2(InvU(SelSet(CursorX))) - PolyLine7.StrokeThickness
                    sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    MainMod.EndX = CurrentX
                    sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                    PolyLine7.Data = Geometry.Parse(sData)
                    Canvas2.Children.Add(PolyLine7)
                ' Type 8 is drawn only when a diversion line names this line in DivMateLine. The
                ' first such line found gets a base and a body, each two RlcUp wide and centred on
                ' the upstream end. Exit For keeps it to one pair.
                Case 8
                    'only draws the main diversion line (another is drawn for the diversion)
                    If DivExist = True Then
                        For ConnectingScanIndex = 1 To LastLineNo
                            If IsDiversion(ConnectingScanIndex) = True And DivMateLine(ConnectingScanIndex) = SelSet(CursorX) Then
                                RlcUp = DStrLen * 0.5
                                If PSpan(SelSet(CursorX)) >= DStrLen Then RlcUp = DStrLen * 0.75  'if PpanDn > DStrLen then increase RlcUp
                                Vert = 0.3
                                'Draw Main Diversion Line
                                Dim PolyLineMain8 As New System.Windows.Shapes.Path 'main line polyline
                                PolyLineMain8.ToolTip = "Main Diversion Line " & Format(ConnectingScanIndex, "0") & " - " & GetInletName(Inltype(ConnectingScanIndex))
                                sData = ""
                                If Prof3DOn = True Then
                                    PolyLineMain8.Stroke = Brushes.Gray
                                    If DStrType = "Cir" Then 'mossy pipe - Set to gray
                                        PolyLineMain8.Fill = ProfMHBrush 'v37.03
                                    Else
                                        PolyLineMain8.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                                    End If
                                    PolyLineMain8.StrokeThickness = 1
                                Else
                                    PolyLineMain8.Stroke = LineColor
                                    PolyLineMain8.StrokeThickness = 2
                                    PolyLineMain8.Fill = LineColor
                                End If
                                CurrentX = XCanvas2(XCord(CursorX) - RlcUp)
                                MainMod.EndX = XCanvas2(XCord(CursorX) + RlcUp)
                                ' Base top is this line's upstream invert, lowered to the
                                ' diversion line's upstream invert when that is lower and nonzero.
                                InvDn = InvU(SelSet(CursorX)) 'UNLIKE inlets, should used ex invert for diversion lines
                                If InvU(ConnectingScanIndex) < InvDn And InvU(ConnectingScanIndex) <> 0 Then InvDn = InvU(ConnectingScanIndex)
                                CurrentY = YCanvas2(InvDn)
                                MainMod.EndY = YCanvas2(InvDn - (HalfWidth))
                                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                                sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                                PolyLineMain8.Data = Geometry.Parse(sData)
                                Canvas2.Children.Add(PolyLineMain8)
                                'Draw Diversion Line
                                Dim PolyLineDiv As New System.Windows.Shapes.Path 'inlet polyline
                                PolyLineDiv.ToolTip = "Main Diversion Line " & Format(ConnectingScanIndex, "0") & " - " & GetInletName(Inltype(ConnectingScanIndex))
                                sData = ""
                                If Prof3DOn = True Then
                                    PolyLineDiv.Stroke = Brushes.Gray
                                    If DStrType = "Cir" Then 'mossy pipe - Set to gray
                                        PolyLineDiv.Fill = ProfMHBrush 'v37.03
                                    Else
                                        PolyLineDiv.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                                    End If
                                    PolyLineDiv.StrokeThickness = 1
                                Else
                                    PolyLineDiv.Stroke = LineColor
                                    PolyLineDiv.StrokeThickness = 2
                                End If
                                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                MainMod.EndY = YCanvas2(HvU)
                                sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                MainMod.EndX = XCanvas2(XCord(CursorX) + RlcUp)
                                sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                                sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                                PolyLineDiv.Data = Geometry.Parse(sData)
                                Canvas2.Children.Add(PolyLineDiv)
                                Exit For 'don't go through again- only one instance for the Main Diversion Line should be drawn
                            End If
                        Next ConnectingScanIndex
                    End If
                ' Other inlet types get a base and a body centred on the upstream end, each
                ' extending RlcUp to either side.
                Case Else
                    Dim PolyLineV As New System.Windows.Shapes.Path 'Vert size per incet line polyline 
                    PolyLineV.Name = "Line" + Format(SelSet(CursorX), "000")
                    PolyLineV.ToolTip = "Line " & Format(SelSet(CursorX), "0") & " - " & GetInletName(Inltype(SelSet(CursorX)))
                    If NLines > 1 Then PolyLineV.Cursor = Cursors.Hand  'lets the user know a line can be changed
                    sData = ""
                    If Prof3DOn = True Then
                        PolyLineV.Stroke = Brushes.Gray
                        If DStrType = "Cir" Then 'mossy pipe - Set to gray
                            PolyLineV.Fill = ProfMHBrush 'v37.03
                        Else
                            PolyLineV.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                        End If
                        PolyLineV.StrokeThickness = 1
                    Else
                        PolyLineV.Stroke = LineColor
                        PolyLineV.StrokeThickness = 2
                        PolyLineV.Fill = LineColor
                    End If
                    ' The current line is filled dark red in multi-line views; in 3D this replaces
                    ' the structure brush only on the base.
                    If NLines > 1 And LineNo = SelSet(CursorX) Then
                        PolyLineV.Fill = Brushes.DarkRed
                    End If
                    CurrentX = XCanvas2(XCord(CursorX) - RlcUp)
                    MainMod.EndX = XCanvas2(XCord(CursorX) + RlcUp)
                    ' The base top starts at this line's upstream invert and is lowered to any
                    ' lower, nonzero downstream invert of a later-numbered line draining into it,
                    ' so the structure reaches the deepest inflow.
                    InvDn = InvU(SelSet(CursorX)) 'adopt upstream inverts if there is one less than the downstream line
                    For ConnectingScanIndex = SelSet(CursorX) + 1 To LastLineNo
                        If DnsLn(ConnectingScanIndex) = SelSet(CursorX) Then
                            If InvD(ConnectingScanIndex) < InvDn And InvD(ConnectingScanIndex) <> 0 Then InvDn = InvD(ConnectingScanIndex)
                        End If
                    Next
                    CurrentY = YCanvas2(InvDn)
                    MainMod.EndY = YCanvas2(InvDn - (HalfWidth))
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                    PolyLineV.Data = Geometry.Parse(sData)
                    Canvas2.Children.Add(PolyLineV)

                    'Investigate the change so thin lines just show a line and not an arch type appearance
                    Dim PolyLine4 As New System.Windows.Shapes.Path 'bottom horizontal line to support the selection of the line
                    ' The body rises from the base top to HvU and carries the same name, tooltip
                    ' and cursor as the base; it is filled only in 3D.
                    PolyLine4.Name = "Line" + Format(SelSet(CursorX), "000")
                    PolyLine4.ToolTip = "Line " & Format(SelSet(CursorX), "0") & " - " & GetInletName(Inltype(SelSet(CursorX)))
                    If NLines > 1 Then PolyLine4.Cursor = Cursors.Hand  'lets the user know a line can be changed
                    sData = ""
                    If Prof3DOn = True Then
                        PolyLine4.Stroke = Brushes.Gray
                        If DStrType = "Cir" Then 'mossy pipe - Set to gray
                            PolyLine4.Fill = ProfMHBrush 'v37.03
                        Else
                            PolyLine4.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                        End If
                        PolyLine4.StrokeThickness = 1
                    Else
                        PolyLine4.Stroke = LineColor
                        PolyLine4.StrokeThickness = 2
                    End If
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    MainMod.EndY = YCanvas2(HvU)
                    sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    MainMod.EndX = XCanvas2(XCord(CursorX) + RlcUp)
                    sData = sData & " H " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture)
                    sData = sData & " V " & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " H " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture)
                    PolyLine4.Data = Geometry.Parse(sData)
                    Canvas2.Children.Add(PolyLine4)
            End Select

            'add the pulse rectangle for the other lines (if there is one)
            For ConnectingScanIndex = 1 To LastLineNo
                ' Side inflows. In multi-line views, every line draining into this one gets a
                ' small section at the structure, except the next selected line and channels.
                ' Width is rise * |sin(Ang)| and the centre is RlcUp * cos(Ang) past the upstream
                ' end, with Ang in degrees. Example: 90 degrees and rise 2 give width 2 at the end
                ' itself; 0 degrees gives zero width.
                If DnsLn(ConnectingScanIndex) = SelSet(CursorX) And ConnectingScanIndex <> SelSet(CursorX + 1) And NLines > 1 And LType(ConnectingScanIndex) <> 3 Then
                    Dim PulsRise As Single 'pipe rise of pulse chamber
                    Dim PSpanPls As Single ' span of pulse pipe
                    Dim PulsRect As New Shapes.Path 'rect
                    ' An unsized inflow uses the MnPS fallback and is dashed in flat mode.
                    If PRise(ConnectingScanIndex) = 0 Then
                        PulsRise = MnPS / InchesPerFt
                        If Prof3DOn = False Then PulsRect.StrokeDashArray = LineDashArray
                    Else
                        PulsRise = PRise(ConnectingScanIndex)
                    End If
                    PSpanPls = PSpan(ConnectingScanIndex)
                    If PSpanPls = 0 Then PSpanPls = PulsRise
                    If PSpanPls > 2 * RlcUp Then PSpanPls = 2 * RlcUp
                    ' Cosine and sine take Ang in degrees, converted to radians by PI / 180.
                    CurrentX = XCanvas2(XCord(CursorX) + RlcUp * Math.Cos(Ang(ConnectingScanIndex) * Math.PI / 180))
                    MainMod.EndX = XCanvas2((XCord(CursorX) + (RlcUp * Math.Cos(Ang(ConnectingScanIndex) * Math.PI / 180)) + PulsRise * Math.Sin(Ang(ConnectingScanIndex) * Math.PI / 180)))
                    CurrentY = YCanvas2(InvD(ConnectingScanIndex) + PulsRise)
                    MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex))
                    ' Rectangular lines (LType 1) get a rectangle and all others an ellipse. A
                    ' negative angle, or a positive one with ProfReversed, draws the section
                    ' unfilled and dashed.
                    If LType(ConnectingScanIndex) = 1 Then ' Rectangular Pipe
                        Dim PulsRectF As New System.Windows.Shapes.Rectangle
                        If Prof3DOn = True Then
                            PulsRectF.Fill = Brushes.LightGray
                            PulsRectF.Stroke = Brushes.Gray
                            PulsRectF.StrokeThickness = 1
                        Else
                            PulsRectF.Stroke = LineColor
                            PulsRectF.StrokeThickness = 1
                        End If
                        '29.01 adds dashed lines for pulse chambers 
                        If (Ang(ConnectingScanIndex) < 0 And ProfReversed = False) Or (Ang(ConnectingScanIndex) > 0 And ProfReversed = True) Then
                            PulsRectF.Fill = Nothing
                            PulsRectF.StrokeDashArray = LineDashArray
                            PulsRectF.StrokeThickness = 1
                        End If
                        ' Height is the lower canvas Y minus the upper one. It is positive because
                        ' canvas Y grows downward as elevation rises.
                        PulsRectF.Height = MainMod.EndY - CurrentY
                        PulsRectF.Width = Math.Abs(MainMod.EndX - CurrentX)
                        Canvas.SetLeft(PulsRectF, CurrentX - (PulsRectF.Width * 0.5))
                        Canvas.SetTop(PulsRectF, CurrentY)
                        Canvas2.Children.Add(PulsRectF)
                    Else
                        Dim PulsELF As New System.Windows.Shapes.Ellipse
                        If Prof3DOn = True Then
                            PulsELF.Fill = Brushes.LightGray
                            PulsELF.Stroke = Brushes.Gray
                            PulsELF.StrokeThickness = 1
                        Else
                            PulsELF.Stroke = LineColor
                            PulsELF.StrokeThickness = 1
                        End If
                        '29.01 adds dashed lines for pulse chambers 
                        If (Ang(ConnectingScanIndex) < 0 And ProfReversed = False) Or (Ang(ConnectingScanIndex) > 0 And ProfReversed = True) Then
                            PulsELF.Fill = Nothing
                            PulsELF.StrokeDashArray = LineDashArray
                            PulsELF.StrokeThickness = 1
                        End If
                        PulsELF.Height = MainMod.EndY - CurrentY
                        PulsELF.Width = Math.Abs(MainMod.EndX - CurrentX)
                        Canvas.SetLeft(PulsELF, CurrentX - (PulsELF.Width * 0.5))
                        Canvas.SetTop(PulsELF, CurrentY)
                        Canvas2.Children.Add(PulsELF)
                    End If
                End If
            Next ConnectingScanIndex

            ' For the other lines 
            If DnsLn(SelSet(CursorX)) = 0 Then
                ' A line with no downstream line starts right at its downstream end. The remaining
                ' steps for this line therefore use no downstream offset and the thin ellipse
                ' factor.
                RlcDn = 0
                Vert = 0.1
            End If

            'find inlet elbows if CURD is used (only  for Culverts)
            If LType(SelSet(CursorX)) <> 3 And Prof3DOn = True And LType(SelSet(CursorX)) <> 1 And DStrType = "Cir" Then
                'Draw dark ellips 1 (upstream) - replace the Dnline with it's ellipse (use rectangles for upstream end) 
                'if DStrType is rectangle don't show the entrance - this captures all the arch types automatically
                Dim PolyLineE As New System.Windows.Shapes.Ellipse 'short line for PathToolTipLine
                ' 3D round ends are drawn for non-channel, non-rectangular lines when DStrType is
                ' "Cir". The downstream ellipse is skipped when the downstream line is a channel
                ' or type 8. It is one rise high and rise * Vert wide, centred on the downstream
                ' face. Example: rise 3 and Vert 0.3 give 0.9 reach units wide.
                If LType(DnsLn(SelSet(CursorX))) <> 3 And Inltype(DnsLn(SelSet(CursorX))) <> 8 Then
                    PolyLineE = New System.Windows.Shapes.Ellipse
                    ' Only LType 0, 2 and 4 get a fill brush; other types keep an unfilled gray
                    ' outline.
                    Select Case LType(SelSet(CursorX)) 'selection of profile line type style
                        Case 0, 2 'Case Added 11.05
                            PolyLineE.Fill = LineBrush 'or if LtType(LineNo)= 2, b =BlueViolet
                        Case 4  'Case Added 13.05 for a RCBC ARCH
                            PolyLineE.Fill = LineBrushArchProf
                    End Select
                    PolyLineE.Stroke = Brushes.Gray
                    PolyLineE.StrokeThickness = 1
                    CurrentY = YCanvas2(InvD(SelSet(CursorX)))
                    MainMod.EndY = YCanvas2(InvD(SelSet(CursorX)) + PRpls)
                    CurrentX = XCanvas2(XCord(CursorX - 1) + (RlcDn))
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1) + (RlcDn) + (PRpls * Vert))
                    ' Height is positive because the invert's canvas Y lies below the crown's. The
                    ' ellipse's top is placed at the crown.
                    PolyLineE.Height = CurrentY - MainMod.EndY
                    PolyLineE.Width = Math.Abs(MainMod.EndX - CurrentX)
                    Canvas.SetLeft(PolyLineE, CurrentX - (PolyLineE.Width * 0.5))
                    Canvas.SetTop(PolyLineE, MainMod.EndY)
                    Canvas2.Children.Add(PolyLineE)
                End If
                ' Upstream ellipse at the upstream face, reaching rise * Vert further downstream.
                ' Weirs have none.
                If Inltype(SelSet(CursorX)) <> 7 Then
                    'Draw dark ellips 2 (downstream)
                    PolyLineE = New System.Windows.Shapes.Ellipse
                    Select Case LType(SelSet(CursorX)) 'selection of profile line type style
                        Case 0, 2 'Case Added 11.05
                            PolyLineE.Fill = LineBrush
                        Case 4  'Case Added 13.05 for a RCBC ARCH
                            PolyLineE.Fill = LineBrushArchProf
                    End Select

                    PolyLineE.Stroke = Brushes.Gray
                    PolyLineE.StrokeThickness = 1
                    CurrentY = YCanvas2(InvU(SelSet(CursorX))) 'changed from InvD
                    MainMod.EndY = YCanvas2(InvU(SelSet(CursorX)) + PRpls)
                    CurrentX = XCanvas2(XCord(CursorX) - RlcUp)
                    MainMod.EndX = XCanvas2(XCord(CursorX) - RlcUp - (PRpls * Vert))
                    PolyLineE.Height = CurrentY - MainMod.EndY
                    PolyLineE.Width = Math.Abs(CurrentX - MainMod.EndX)
                    Canvas.SetLeft(PolyLineE, CurrentX - (PolyLineE.Width * 0.5))
                    Canvas.SetTop(PolyLineE, MainMod.EndY)
                    Canvas2.Children.Add(PolyLineE)
                End If
            End If
            ' Pipe body for non-channels. A rectangle one rise high is built from the upstream
            ' face to the downstream face at the downstream invert, then skewed and rotated by the
            ' line's drawn slope so it follows the inverts.
            If LType(SelSet(CursorX)) <> 3 Then 'pipe bodies - drawn if not a channel
                If Prof3DOn = True Then 'Was Lt>3
                    'Draw the 3d Line - add pulse chamber elbows if CULDs when Prof3DOn = True
                    'Rectangular Culvert condition
                    Select Case LType(SelSet(CursorX)) 'selection of profile line type style
                        ' Rectangular lines get a light fill with a thin outline, and arches and
                        ' round pipes a brush fill with no outline; flat mode uses only a
                        ' LineColor outline.
                        Case 1 'rectangle
                            LineTRCV.Fill = Brushes.WhiteSmoke
                            LineTRCV.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                            LineTRCV.StrokeThickness = 1
                        Case 4 'arch
                            LineTRCV.Fill = LineBrushArchProf 'we used LineTRCV as it was setup outside the IF statements (to draw the Culverts)
                            LineTRCV.StrokeThickness = 0
                        Case 0, 2 'Normal PIPE case
                            LineTRCV.Fill = LineBrush 'or if LtType(LineNo)= 2, b =BlueViolet
                            LineTRCV.StrokeThickness = 0
                    End Select
                    LineTRCV.Stroke = Brushes.Gray
                Else
                    LineTRCV.Stroke = LineColor
                    LineTRCV.StrokeThickness = 2
                End If
                sData = ""
                Dim GeLngth As Double
                ' GeLngth and GeWidth are the canvas-pixel rise and run between the inverts at the
                ' two faces, so Angle is the slope as it appears on screen. Canvas Y grows
                ' downward, so a higher upstream invert gives a negative GeLngth.
                GeLngth = YCanvas2(InvU(SelSet(CursorX))) - YCanvas2(InvD(SelSet(CursorX))) 'distance from y1 to y2 ( InvUp - InvDn)
                Dim GeWidth As Double
                If Inltype(SelSet(CursorX)) = 7 Then
                    GeWidth = XCanvas2(XCord(CursorX)) - XCanvas2(XCord(CursorX - 1) + RlcDn)     'Changed here to match with the top line 11.04
                Else
                    GeWidth = XCanvas2(XCord(CursorX) - RlcUp) - XCanvas2(XCord(CursorX - 1) + RlcDn)    'Changed here to match with the top line 11.04
                End If
                Dim Angle As Double = Math.Atan(GeLngth / GeWidth) 'GWater angle (rad)
                ' AdjHt is the extra length of the slope over the flat reach, |L / cos(Angle) -
                ' L|, and it shifts the upstream edge. Example: reach 100 with cos(Angle) 0.98
                ' gives about 2.04.
                Dim AdjHt As Double = Math.Abs((ReachLengths(SelSet(CursorX)) / Math.Cos(Angle)) - ReachLengths(SelSet(CursorX))) 'adjusts the location of the pipe due to grade


                ' Weir lines reach the full upstream end. With InlEdge 2 the top corner sits one
                ' rise further out, which gives a slanted end.
                If Inltype(SelSet(CursorX)) = 7 Then
                    If InlEdge(SelSet(CursorX)) = 2 Then
                        CurrentX = XCanvas2(XCord(CursorX) + AdjHt + PRise(SelSet(CursorX))) 'used for weir on DS flange
                        MainMod.EndX = XCanvas2(XCord(CursorX) + AdjHt)
                    Else
                        CurrentX = XCanvas2(XCord(CursorX) + AdjHt)
                        MainMod.EndX = CurrentX
                    End If
                Else
                    CurrentX = XCanvas2(XCord(CursorX) - RlcUp + AdjHt)
                    MainMod.EndX = CurrentX
                End If
                CurrentY = YCanvas2(InvD(SelSet(CursorX)))
                ' For slopes of 0.05 or more the height is the rise times cos(Angle), so the skew
                ' does not enlarge the pipe; flatter lines use the full rise. Example: rise 2 with
                ' cos 0.95 gives 1.9.
                If Math.Abs(SLInv(SelSet(CursorX))) >= 0.05 Then
                    MainMod.EndY = YCanvas2(InvD(SelSet(CursorX)) + (PRpls * Math.Cos(Angle)))
                Else
                    MainMod.EndY = YCanvas2(InvD(SelSet(CursorX)) + PRpls)
                End If
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                ' The top runs to the downstream face, or to the end itself when there is no
                ' downstream line. The path then drops to the invert and returns to the starting
                ' corner.
                If DnsLn(SelSet(CursorX)) = 0 Then
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1))
                Else
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1) + RlcDn)
                End If
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                'straihgt divder
                If DnsLn(SelSet(CursorX)) = 0 Then
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1))
                Else
                    MainMod.EndX = XCanvas2(XCord(CursorX - 1) + RlcDn)
                End If
                MainMod.EndY = YCanvas2(InvD(SelSet(CursorX)))
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                ' The skew shears the rectangle by the slope angle around its upstream bottom
                ' corner. The rotation by the same angle then turns it around the downstream
                ' bottom corner, which is the last point set, so the bottom edge follows the drawn
                ' slope. RenderTransform changes only how the shape is painted, not its layout.
                Dim SkewGroup As New TransformGroup
                Dim PipeSkew As New SkewTransform
                PipeSkew.CenterX = CurrentX
                PipeSkew.CenterY = CurrentY
                PipeSkew.AngleX = Angle * 180 / Math.PI
                PipeSkew.AngleY = 0
                SkewGroup.Children.Add(PipeSkew)
                Dim PipeRotate As New RotateTransform
                PipeRotate.CenterX = MainMod.EndX
                PipeRotate.CenterY = MainMod.EndY
                PipeRotate.Angle = Angle * 180 / Math.PI
                SkewGroup.Children.Add(PipeRotate)
                LineTRCV.RenderTransform = SkewGroup
                LineTRCV.Data = Geometry.Parse(sData)
                Canvas2.Children.Add(LineTRCV)
            Else
                'v37.04-1, add pipe and grates if inlets if Prof3DOn = True And  ProfGrndOn = True
                LineTRCV.Opacity = 0.7
                ' Channel line: a thick translucent stroke along the invert. It is dark red for
                ' the current line in multi-line views, otherwise goldenrod with ground display
                ' and yellow-green without.
                If NLines > 1 And LineNo = SelSet(CursorX) Then  'we used LineTRCV as it was setup outside the IF statements (to draw the Culverts)
                    LineTRCV.Stroke = Brushes.DarkRed
                Else
                    If ProfGrndOn = True Then
                        LineTRCV.Stroke = Brushes.DarkGoldenrod
                    Else
                        LineTRCV.Stroke = Brushes.YellowGreen
                    End If
                End If
                LineTRCV.StrokeThickness = 8
                sData = ""
                ' The channel starts at the upstream face, one pixel right, or exactly at the face
                ' for the last of several lines. Otherwise, the first later-numbered line draining
                ' into it makes the path begin with a vertical run from that line's downstream
                ' invert, 3 more pixels right, down to this line's upstream invert.
                CurrentX = XCanvas2(XCord(CursorX) - RlcUp) + 1 'adjusted by 1 for accuracy
                CurrentY = YCanvas2(InvU(SelSet(CursorX))) + (LineTRCV.StrokeThickness * 0.5)
                If CursorX = NLines And NLines > 1 Then 'reset for last line (chain)
                    CurrentX = XCanvas2((XCord(CursorX) - RlcUp))
                    CurrentY = YCanvas2(InvU(SelSet(CursorX))) + (LineTRCV.StrokeThickness * 0.5)
                Else
                    For ConnectingScanIndex = SelSet(CursorX) + 1 To LastLineNo 'reset to match invert of line of pipe if chain
                        If DnsLn(ConnectingScanIndex) = SelSet(CursorX) Then
                            CurrentX = CurrentX + ((LineTRCV.StrokeThickness * 0.5) - 1) 'further adjusts the pipe location by a half of the thickness of pipe added to the 1.5
                            CurrentY = YCanvas2(InvD(ConnectingScanIndex))
                            Exit For
                        End If
                    Next ConnectingScanIndex
                End If
                MainMod.EndX = CurrentX
                MainMod.EndY = YCanvas2(InvU(SelSet(CursorX))) + (LineTRCV.StrokeThickness * 0.5)
                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                ' The path runs down the invert to the downstream face, pulled left by half the
                ' stroke when a downstream line exists. It then drops to that line's upstream
                ' invert, or to this line's downstream invert when that is zero.
                MainMod.EndX = XCanvas2(XCord(CursorX - 1) + (RlcDn)) 'change point again for upstream line
                If DnsLn(SelSet(CursorX)) > 0 Then MainMod.EndX = MainMod.EndX - (LineTRCV.StrokeThickness * 0.5)
                MainMod.EndY = YCanvas2(InvD(SelSet(CursorX))) + (LineTRCV.StrokeThickness * 0.5)
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                If DnsLn(SelSet(CursorX)) > 0 Then
                    If InvU(DnsLn(SelSet(CursorX))) = 0 Then
                        MainMod.EndY = YCanvas2(InvD(SelSet(CursorX)))
                    Else
                        MainMod.EndY = YCanvas2(InvU(DnsLn(SelSet(CursorX))))
                    End If
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                End If
                LineTRCV.Data = Geometry.Parse(sData)
                Canvas2.Children.Add(LineTRCV)
            End If
            'add applicable crossing(s)
            If Crossing.Exist And SelSet(CursorX) > 0 Then
                ' CrossConflict refreshes the shared Crossing record for this line.
                CrossConflict(SelSet(CursorX))
                ' Here ConflictZ must be above zero, which is stricter than the nonzero check used
                ' when sizing the window.
                If Crossing.ConflictX <> 0 And Crossing.ConflictY <> 0 And Crossing.ConflictZ > 0 Then
                    Dim ConflictId As String = "Crossing"
                    ' Tooltip text: circular crossings show Wid * InchesPerFt as a diameter, and
                    ' rectangular ones show Ht x Wid, both rounded to whole numbers and followed
                    ' by UnitIn.
                    Select Case Crossing.Shape
                        Case 0
                            ConflictId = "Circular " & ConflictId
                            ConflictId = ConflictId & " @ " & Format(Crossing.Wid * InchesPerFt, "0")
                            ConflictId = ConflictId & " " & UnitIn & " Dia"
                        Case 1
                            ConflictId = "Rectangular " & ConflictId
                            ConflictId = ConflictId & " @ " & Format(Crossing.Ht * InchesPerFt, "0") & " x " & Format(Crossing.Wid * InchesPerFt, "0")
                            ConflictId = ConflictId & " " & UnitIn
                    End Select
                    ' Pipe invert at the crossing, found from its distance from the downstream end
                    ' with SLInv taken as rise per unit length; the crown is one rise higher.
                    ' Example: InvD 100, distance 40, SLInv 0.01 and rise 2 give 100.4 and 102.4.
                    Dim InvDns As Single = InvD(SelSet(CursorX)) + (Crossing.ConflictLineDist * SLInv(SelSet(CursorX))) 'invert of the pipe at the crossing
                    Dim InvUps As Single = InvDns + PRise(SelSet(CursorX))
                    Dim Cncrnce As Single = 0
                    ' Clearance when the two do not clash. With the crossing above, it is crossing
                    ' bottom minus crown; otherwise it is invert minus crossing top. Example:
                    ' ConflictZ 104 gives 1.6; ConflictZ 96 with Ht 2 gives 2.4. vbCr starts a
                    ' second tooltip line.
                    If Crossing.DoTheyCrash = False Then
                        'check for crossing clerance (there is no elbow so the calcs differ here)
                        If Crossing.ConflictZ > InvUps Then
                            Cncrnce = Crossing.ConflictZ - InvUps
                        Else
                            Cncrnce = InvDns - Crossing.ConflictZ - Crossing.Ht
                        End If
                        'insert clearance into the label (v37.02)
                        ConflictId = ConflictId & vbCr & Format(Cncrnce, UnitFormat) & " " & UnitFeet & " clearance"

                    End If

                    ' The crossing is drawn from ConflictZ to ConflictZ + Ht and centred at its
                    ' distance along this line.
                    Select Case Crossing.Shape
                        Case 0 'circular
                            Dim CrossShape As New Shapes.Ellipse
                            CrossShape.Fill = Brushes.WhiteSmoke
                            CrossShape.Stroke = LineColor
                            CrossShape.StrokeThickness = 2
                            CrossShape.ToolTip = ConflictId 'added 15.04
                            CurrentY = YCanvas2(Crossing.ConflictZ)
                            MainMod.EndY = YCanvas2(Crossing.ConflictZ + Crossing.Ht)
                            CurrentX = XCanvas2(XCord(CursorX - 1) + Crossing.ConflictLineDist)
                            CrossShape.Height = CurrentY - MainMod.EndY
                            ' Wid is turned into pixels with Canvas2.Width over the window width,
                            ' the same ratio the horizontal margins were built around.
                            CrossShape.Width = Crossing.Wid * Canvas2.Width / (xMax2 - xMin2)
                            Canvas.SetLeft(CrossShape, CurrentX - (CrossShape.Width * 0.5))
                            Canvas.SetTop(CrossShape, MainMod.EndY)
                            Canvas2.Children.Add(CrossShape)
                        Case 1 'rectangular
                            Dim CrossShape As New Shapes.Rectangle
                            CrossShape.Fill = Brushes.WhiteSmoke
                            CrossShape.Stroke = LineColor
                            CrossShape.StrokeThickness = 2
                            CrossShape.RadiusX = 4
                            CrossShape.RadiusY = CrossShape.RadiusX
                            CrossShape.ToolTip = ConflictId 'added 15.04
                            CurrentY = YCanvas2(Crossing.ConflictZ)
                            MainMod.EndY = YCanvas2(Crossing.ConflictZ + Crossing.Ht)
                            CurrentX = XCanvas2(XCord(CursorX - 1) + Crossing.ConflictLineDist)
                            CrossShape.Height = CurrentY - MainMod.EndY
                            CrossShape.Width = Crossing.Wid * Canvas2.Width / (xMax2 - xMin2)
                            Canvas.SetLeft(CrossShape, CurrentX - (CrossShape.Width * 0.5))
                            Canvas.SetTop(CrossShape, MainMod.EndY)
                            Canvas2.Children.Add(CrossShape)
                    End Select

                    If Crossing.DoTheyCrash = False Then
                        ' Dimension line at the crossing's X, running between crown and crossing
                        ' bottom, or between crossing top and invert. It extends 5 pixels past
                        ' each end.
                        Dim ConflictLn As New Shapes.Line
                        ConflictLn.Stroke = Brushes.Black
                        ConflictLn.StrokeThickness = 1
                        ConflictLn.Opacity = 0.7
                        ConflictLn.X1 = CurrentX
                        ConflictLn.X2 = CurrentX
                        If Crossing.ConflictZ > InvUps Then
                            ConflictLn.Y1 = YCanvas2(InvUps) - 5
                            ConflictLn.Y2 = CurrentY + 5
                        Else
                            ConflictLn.Y1 = MainMod.EndY - 5
                            ConflictLn.Y2 = YCanvas2(InvD(SelSet(CursorX)) + (Crossing.ConflictLineDist * SLInv(SelSet(CursorX)))) + 5
                        End If

                        ' The dimension line, its arrowheads and the number appear only when the
                        ' clearance is at least half a Y spacing, so small gaps are not crowded.
                        If Cncrnce >= Scy * 0.5 Then 'added to provide a minimum spacing for the arrows
                            Canvas2.Children.Add(ConflictLn)
                            Dim ClAr1 As New Shapes.Path
                            ' sData is cleared before the two DrawLineArrow calls and parsed after
                            ' them, so whatever they append there becomes ClAr1's geometry, one
                            ' arrowhead per direction.
                            sData = ""
                            ClAr1.Stroke = Brushes.White
                            ClAr1.Fill = Brushes.Black
                            ClAr1.Opacity = 0.7
                            ClAr1.StrokeThickness = 0.2
                            DrawLineArrow(CurrentX, CurrentX, ConflictLn.Y2, ConflictLn.Y1)
                            DrawLineArrow(CurrentX, CurrentX, ConflictLn.Y1, ConflictLn.Y2)
                            ClAr1.Data = Geometry.Parse(sData)
                            Canvas2.Children.Add(ClAr1)
                            Dim FontSz As Integer
                            ' Font size is 12 for up to three lines and 10 above, plus the user's
                            ' ProfFontScale offset, kept between 4 and 36.
                            If NLines <= 3 Then ' font size for profiles with less than three lines
                                FontSz = 12
                            Else
                                FontSz = 10
                            End If
                            FontSz = FontSz + ProfFontScale 'add in the font size
                            If FontSz < 4 Then FontSz = 4            'minimum of 4 points
                            If FontSz > 36 Then FontSz = 36         'maximum of 36 points
                            legend = New System.Windows.Controls.Label
                            legend.Content = Format(Cncrnce, UnitFormat) & " " & UnitFeet
                            legend.Foreground = System.Windows.Media.Brushes.Black
                            legend.FontFamily = New FontFamily("Arial")
                            legend.FontSize = FontSz
                            legend.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
                            ExtentSize = legend.DesiredSize
                            ' Rotated -90 degrees about its top-left corner, the text reads upward
                            ' and extends above its Top. Top is the dimension's midpoint plus half
                            ' the text width, which centres the text. Example: ends at 200 and 260
                            ' with width 40 give Top 250 and text from 210 to 250.
                            legend.RenderTransformOrigin = New Point(0.0, 0.0)
                            legend.RenderTransform = New RotateTransform(-90)
                            Canvas.SetLeft(legend, CurrentX + 0.05 * ExtentSize.Height)
                            Canvas.SetTop(legend, ConflictLn.Y1 + (ConflictLn.Y2 - ConflictLn.Y1) * 0.5 + ExtentSize.Width * 0.5)
                            Canvas2.Children.Add(legend)
                        End If
                    End If
                End If
            End If

            'add the Line Labels if the selected box is checked
            If ProfLineLabOn = True Then DrawProfileLineLabel(CursorX, NLines)

            'add Junction Labels (use the HvD label as line 1 for lines where the water surface will never be higher)
            HvD = HvU
            ' The upstream junction label sits at least one rise above the upstream invert.
            If HvD < InvU(SelSet(CursorX)) + PRpls Then HvD = InvU(SelSet(CursorX)) + PRpls
            DrawProfileJunctLabel(CursorX, HvD)

            ' Place the Hydraulic Grade Line on the drawing (optional)
            ' add a quasi intl area for head losses for CULDs
            If ResultsAreCurrent = True And QCh(SelSet(CursorX)) > 0 Then
                ' Grade lines are drawn only with current results and positive flow in this line.
                ' The HGL is assembled in sData and added as one DodgerBlue path.
                If ProfHGLOn = True Then
                    Dim ChLIX, ChLCX, ChLIY, ChLCY As Single
                    Dim Polyline3 As New System.Windows.Shapes.Path 'HGL line polyline

                    ' intlp and intlpUp are the horizontal room at each end for the curved
                    ' junction transitions, starting at the structure half-widths. For a
                    ' non-channel type 8 line the upstream room is half the rise, or zero when
                    ' DepU equals DischargeCoeff after both are truncated to three decimals
                    ' (1.23456 becomes 1.234). Below a non-channel type 8 downstream line, the
                    ' downstream room is half the rise.
                    Dim intlp As Single = RlcDn
                    Dim intlpUp As Single = RlcUp
                    If LType(SelSet(CursorX)) <> 3 Then
                        If Inltype(SelSet(CursorX)) = 8 Then 'added minor loss elbow for CULD (Jump condition)
                            intlpUp = PRise(SelSet(CursorX)) * 0.5 'reset RlcUp for Hg lines
                            If Fix(DepU(SelSet(CursorX)) * 1000) / 1000 = Fix(DischargeCoeff(SelSet(CursorX)) * 1000) / 1000 Then intlpUp = 0 '29.02
                        End If

                        'v30 (add here to show the drop for the DnLn jump to the current line) 
                        If Inltype(DnsLn(SelSet(CursorX))) = 8 And LType(DnsLn(SelSet(CursorX))) <> 3 Then intlp = PRise(SelSet(CursorX)) * 0.5
                    End If
                    sData = ""
                    Polyline3.Stroke = Brushes.DodgerBlue
                    ' The HGL stroke is thicker when only one line is shown.
                    If NLines > 1 Then
                        Polyline3.StrokeThickness = 2 'increased 0.5 in ver 26.00 to reflect usage 
                    Else
                        Polyline3.StrokeThickness = 3 'increased 0.5 in ver 26.00 to reflect usage, set to 3.5 in V28
                    End If
                    ' With a jump the path runs from the junction grade below, S-curves down to
                    ' HgDn, and goes straight to the jump start at JmpLoc at HgJ2. It then
                    ' S-curves to HgJ1 at JmpLoc + JmpLen and continues to HgUp. pulup is the
                    ' downstream room when there is a downstream line, and zero otherwise.
                    If Jump(SelSet(CursorX)) = True Then  'check ig Jump, and if sum add drop
                        Dim pulup As Single = 0 'if its a pulse chamber get the value for it
                        If DnsLn(SelSet(CursorX)) > 0 Then pulup = intlp
                        If Inltype(DnsLn(SelSet(CursorX))) = 8 Then
                            CurrentX = XCanvas2(XCord(CursorX - 1))
                        Else
                            CurrentX = XCanvas2(XCord(CursorX - 1) + (pulup * 0.5))
                        End If
                        ' Start height is this line's HgDn when it is the last line or drains into
                        ' a channel; otherwise it is the downstream line's HgJa, the grade in the
                        ' junction.
                        If DnsLn(SelSet(CursorX)) = 0 Then  'Draw the pulse chamber
                            CurrentY = YCanvas2(HgDn(SelSet(CursorX)))
                        Else
                            If LType(DnsLn(SelSet(CursorX))) = 3 Then
                                CurrentY = YCanvas2(HgDn(SelSet(CursorX)))
                            Else
                                CurrentY = YCanvas2(HgJa(DnsLn(SelSet(CursorX))))
                            End If
                        End If
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        ' A channel draining into a non-channel with DepU below its rise, or into
                        ' a weir, curves over the distance DepD. Otherwise the path is a straight
                        ' run to HgDn at pulup.
                        If LType(SelSet(CursorX)) = 3 And DnsLn(SelSet(CursorX)) > 0 Then
                            If LType(DnsLn(SelSet(CursorX))) <> 3 And (DepU(DnsLn(SelSet(CursorX))) < PRise(DnsLn(SelSet(CursorX))) Or Inltype(DnsLn(SelSet(CursorX))) = 7) Then
                                ChLIY = CurrentY
                                ChLIX = XCanvas2(XCord(CursorX - 1) + (DepD(SelSet(CursorX)) * 0.5))
                                ChLCY = YCanvas2(HgDn(SelSet(CursorX)))
                                ChLCX = ChLIX
                                MainMod.EndX = XCanvas2(XCord(CursorX - 1) + DepD(SelSet(CursorX))) 'up of pipe in street
                                MainMod.EndY = YCanvas2(HgDn(SelSet(CursorX)))
                                sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            Else
                                MainMod.EndX = XCanvas2(XCord(CursorX - 1) + pulup)
                                MainMod.EndY = YCanvas2(HgDn(SelSet(CursorX)))
                                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If
                        Else
                            ' Both Bezier control points share one X, the first at the start
                            ' height and the second at the end height, which gives an S-shaped
                            ' drop. The control X is half of intlp below a type 8 structure, and
                            ' three quarters of pulup otherwise.
                            ChLIY = CurrentY
                            If Inltype(DnsLn(SelSet(CursorX))) = 8 Then
                                ChLIX = XCanvas2((XCord(CursorX - 1) + (0.5 * intlp)))
                            Else
                                ChLIX = XCanvas2((XCord(CursorX - 1) + (0.75 * pulup)))
                            End If
                            ChLCY = YCanvas2(HgDn(SelSet(CursorX)))
                            ChLCX = ChLIX
                            MainMod.EndX = XCanvas2(XCord(CursorX - 1) + (pulup))
                            MainMod.EndY = ChLCY
                            sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If

                        ' The jump starts JmpLoc past the downstream room, at HgJ2.
                        MainMod.EndX = XCanvas2((XCord(CursorX - 1) + pulup + (JmpLoc(SelSet(CursorX)))))
                        MainMod.EndY = YCanvas2(HgJ2(SelSet(CursorX))) 'END at this point
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                        'With straight grade 
                        Dim GeWidth As Single
                        Dim GEx As Single = (XCord(CursorX - 1) + pulup) 'Start of the DH grade line
                        ' The second control point is lowered by half the invert drop across the
                        ' jump, SLInv * JmpLen / 2, so the curve eases into HgJ1. GeWidth here is
                        ' the canvas X of the jump's end.
                        ChLCY = YCanvas2(HgJ1(SelSet(CursorX)) - (SLInv(SelSet(CursorX)) * JmpLen(SelSet(CursorX)) * 0.5))
                        MainMod.EndY = YCanvas2(HgJ1(SelSet(CursorX)))
                        ChLIX = XCanvas2((GEx + JmpLoc(SelSet(CursorX)) + (JmpLen(SelSet(CursorX)) * 0.5)))
                        ChLIY = YCanvas2(HgJ2(SelSet(CursorX)))
                        ChLCX = ChLIX
                        GeWidth = XCanvas2(GEx + JmpLoc(SelSet(CursorX)) + JmpLen(SelSet(CursorX)))
                        sData = sData + " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(GeWidth, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        ' Channels hand the upstream end to UpstreamChnTrans with the upstream
                        ' room, and whatever it appends to sData becomes part of this path when it
                        ' is parsed below. Pipes go straight to HgUp, short of the upstream end by
                        ' the upstream room.
                        If LType(SelSet(CursorX)) = 3 Then
                            UpstreamChnTrans(intlpUp)
                        Else
                            MainMod.EndX = XCanvas2((XCord(CursorX) - intlpUp)) 'Shifts the pt to the left to close the elbow
                            MainMod.EndY = YCanvas2(HgUp(SelSet(CursorX)))
                            sData = sData + " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If
                    Else
                        ' Without a jump, a line that has a downstream line starts at the junction
                        ' grade and curves down to HgDn at intlp, then runs to HgUp.
                        If DnsLn(SelSet(CursorX)) > 0 Then
                            If Inltype(DnsLn(SelSet(CursorX))) = 8 Then
                                CurrentX = XCanvas2((XCord(CursorX - 1))) 'used for a drop jump j with a null inlet (same point as hor line)
                            Else
                                CurrentX = XCanvas2((XCord(CursorX - 1) + (0.5 * intlp)))
                            End If
                            If LType(DnsLn(SelSet(CursorX))) = 3 Then
                                CurrentY = YCanvas2(HgDn(SelSet(CursorX))) 'same with a street except it drops from the hgDn to the grade of the street
                            Else
                                CurrentY = YCanvas2(HgJa(DnsLn(SelSet(CursorX)))) 'change to hgJa
                            End If
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            If LType(SelSet(CursorX)) = 3 Then
                                If LType(DnsLn(SelSet(CursorX))) <> 3 And (DepU(DnsLn(SelSet(CursorX))) < PRise(DnsLn(SelSet(CursorX))) Or Inltype(DnsLn(SelSet(CursorX))) = 7) Then
                                    ChLIY = CurrentY
                                    ChLIX = XCanvas2((XCord(CursorX - 1) + (DepD(SelSet(CursorX)) * 0.5)))
                                    ChLCY = YCanvas2(HgDn(SelSet(CursorX)))
                                    ChLCX = ChLIX
                                    MainMod.EndX = XCanvas2((XCord(CursorX - 1) + DepD(SelSet(CursorX)))) 'up of pipe in street
                                    MainMod.EndY = YCanvas2(HgDn(SelSet(CursorX)))
                                    sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                Else
                                    MainMod.EndX = XCanvas2((XCord(CursorX - 1) + intlp))
                                    MainMod.EndY = YCanvas2(HgDn(SelSet(CursorX)))
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                End If
                            Else
                                ChLIY = CurrentY
                                If Inltype(DnsLn(SelSet(CursorX))) = 8 Then
                                    ChLIX = XCanvas2((XCord(CursorX - 1) + (0.5 * intlp)))
                                Else
                                    ChLIX = XCanvas2((XCord(CursorX - 1) + (0.75 * intlp)))
                                End If
                                ChLCY = YCanvas2(HgDn(SelSet(CursorX)))
                                ChLCX = ChLIX
                                MainMod.EndX = XCanvas2((XCord(CursorX - 1) + intlp))
                                MainMod.EndY = ChLCY
                                sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If
                            If LType(SelSet(CursorX)) = 3 Then
                                UpstreamChnTrans(intlpUp)
                            Else
                                MainMod.EndX = XCanvas2((XCord(CursorX) - intlpUp)) 'moves the starting point 1 foot and the width, 1 foot over
                                MainMod.EndY = YCanvas2(HgUp(SelSet(CursorX)))
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If
                        Else
                            ' A last line starts directly at its HgDn at the downstream end and
                            ' runs to the upstream end.
                            CurrentX = XCanvas2(XCord(CursorX - 1))
                            CurrentY = YCanvas2(HgDn(SelSet(CursorX)))
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            If LType(SelSet(CursorX)) = 3 Then
                                UpstreamChnTrans(intlpUp)
                            Else
                                MainMod.EndX = XCanvas2((XCord(CursorX) - intlpUp)) 'moves the starting point 1 foot and the width, 1 foot over
                                MainMod.EndY = YCanvas2(HgUp(SelSet(CursorX)))
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If
                        End If
                    End If
                    'Draw Pt for other end of Hg 7/15/12 added if stmt due to street losses at the end
                    If LType(SelSet(CursorX)) <> 3 Then
                        ' Pipe lines close with an S-curve from HgUp to HgJa, the grade inside the
                        ' upstream structure. It ends half the upstream room past the end, or at
                        ' the end itself for types 7 and 8.
                        ChLIY = YCanvas2(HgUp(SelSet(CursorX)))
                        ChLIX = XCanvas2((XCord(CursorX) - (0.5 * intlpUp)))
                        ChLCY = YCanvas2(HgJa(SelSet(CursorX)))
                        ChLCX = ChLIX
                        If Inltype(SelSet(CursorX)) = 7 Or Inltype(SelSet(CursorX)) = 8 Then
                            MainMod.EndX = XCanvas2((XCord(CursorX)))
                        Else
                            MainMod.EndX = XCanvas2((XCord(CursorX) + (0.5 * intlpUp)))
                        End If
                        MainMod.EndY = ChLCY
                        sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    Else
                        ' Channels become a filled, translucent water area instead. The path drops
                        ' to the upstream invert, crosses to the downstream invert at intlp (half
                        ' a stroke above it), and the fill closes the shape.
                        If LType(SelSet(CursorX)) = 3 Then
                            Polyline3.Fill = Brushes.DodgerBlue
                            Polyline3.Opacity = 0.7
                            MainMod.EndY = YCanvas2(InvU(SelSet(CursorX))) 'point at the starting point vertically
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            MainMod.EndX = XCanvas2((XCord(CursorX - 1) + intlp)) 'moves the starting point the street depth over
                            MainMod.EndY = YCanvas2(InvD(SelSet(CursorX))) - (Polyline3.StrokeThickness * 0.5)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If
                    End If
                    Polyline3.Data = Geometry.Parse(sData)
                    Canvas2.Children.Add(Polyline3)

                    ' Overtopping flow over an overtopping weir with Qby above zero. A filled
                    ' shape runs from the downstream ground at the start up to the weir crest two
                    ' HalfWidth before the end, across the crest, and up to HgJa. It then comes
                    ' back and drops to ground plus GutterDepth at the start.
                    If Inltype(SelSet(CursorX)) = 7 And WeirOvertop(SelSet(CursorX)) = 1 And Qby(SelSet(CursorX)) > 0 Then 'adds the overtopping flow here
                        Polyline3 = New System.Windows.Shapes.Path 'Added 14.10 for weir overttopping 
                        Polyline3.ToolTip = "Overtopping Flow"
                        Polyline3.Stroke = Brushes.DodgerBlue
                        Polyline3.Fill = Brushes.DodgerBlue
                        Polyline3.Opacity = 0.7
                        Polyline3.StrokeThickness = 0
                        If Inltype(DnsLn(SelSet(CursorX))) = 8 Or LType(DnsLn(SelSet(CursorX))) = 3 Then
                            CurrentX = XCanvas2((XCord(CursorX - 1))) 'used for a no drop jump j with a null inlet (same point as hor line)
                        Else
                            CurrentX = XCanvas2((XCord(CursorX - 1) + (0.5 * intlp)))
                        End If
                        CurrentY = YCanvas2(GroundElevationDown(SelSet(CursorX)))
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        MainMod.EndX = XCanvas2(XCord(CursorX) - (2 * (HalfWidth)))
                        MainMod.EndY = YCanvas2(WeirElev(SelSet(CursorX)))
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        MainMod.EndX = XCanvas2(XCord(CursorX))
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        MainMod.EndY = YCanvas2(HgJa(SelSet(CursorX)))
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        MainMod.EndX = XCanvas2(XCord(CursorX) - (2 * (HalfWidth)))
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        MainMod.EndX = CurrentX
                        MainMod.EndY = YCanvas2(GroundElevationDown(SelSet(CursorX)) + GutterDepth(SelSet(CursorX)))
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        Polyline3.Data = Geometry.Parse(sData)
                        Canvas2.Children.Add(Polyline3)
                    End If
                End If 'this is the conditional if statement to draw hgl and overflow ligns


                'Draw the EGLs on each side of the Line(and the PRISE as long as ProfGrndOn = True)
                If ProfEGLOn = True Then
                    Dim ChLIX, ChLCX, ChLIY, ChLCY As Single
                    ' The EGL mirrors the HGL using the Eg arrays, drawn as a thin dashed black
                    ' line. The type 8 upstream room is a quarter of the rise instead of half, and
                    ' jump heights add HvJ1 and HvJ2 to HgJ1 and HgJ2.
                    Dim intlp2 As Single = RlcDn
                    Dim intlpUp2 As Single = RlcUp
                    If LType(SelSet(CursorX)) <> 3 Then
                        If Inltype(SelSet(CursorX)) = 8 Then
                            intlpUp2 = PRise(SelSet(CursorX)) * 0.25 'reset RlcUp for Hg lines
                            If Fix(DepU(SelSet(CursorX)) * 1000) / 1000 = Fix(DischargeCoeff(SelSet(CursorX)) * 1000) / 1000 Then intlpUp2 = 0 '29.02
                        End If
                        'v30 (add here to show the drop for the DnLn jump to the current line) 
                        If Inltype(DnsLn(SelSet(CursorX))) = 8 And LType(DnsLn(SelSet(CursorX))) <> 3 Then intlp2 = PRise(SelSet(CursorX)) * 0.5
                    End If
                    Dim PulSpan As New Shapes.Path
                    sData = ""
                    PulSpan.Stroke = Brushes.Black
                    PulSpan.StrokeThickness = 1
                    PulSpan.StrokeDashArray = LineDashArray

                    ' Same jump sequence as the HGL, starting from EgD, or from the downstream
                    ' line's EgJa when that line is not a channel.
                    If Jump(SelSet(CursorX)) = True Then  'check ig Jump, and if sum add drop- jl  
                        Dim pulup As Single 'if its a pulse chamber get the value for it
                        If DnsLn(SelSet(CursorX)) > 0 Then pulup = intlp2 Else pulup = 0
                        If Inltype(DnsLn(SelSet(CursorX))) = 8 Then
                            CurrentX = XCanvas2((XCord(CursorX - 1))) 'used for a drop jump j with a null inlet (same point as hor line)
                        Else
                            CurrentX = XCanvas2((XCord(CursorX - 1) + (pulup * 0.5)))
                        End If
                        If DnsLn(SelSet(CursorX)) = 0 Then
                            CurrentY = YCanvas2(EgD(SelSet(CursorX)))
                        Else
                            If LType(DnsLn(SelSet(CursorX))) = 3 Then
                                CurrentY = YCanvas2(EgD(SelSet(CursorX)))
                            Else
                                CurrentY = YCanvas2(EgJa(DnsLn(SelSet(CursorX))))
                            End If
                        End If
                        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        ChLIY = CurrentY
                        If Inltype(DnsLn(SelSet(CursorX))) = 8 Then
                            ChLIX = XCanvas2((XCord(CursorX - 1) + (0.5 * intlp2)))
                        Else
                            ChLIX = XCanvas2((XCord(CursorX - 1) + (0.75 * pulup)))
                        End If
                        ChLCY = YCanvas2(EgD(SelSet(CursorX)))
                        ChLCX = ChLIX
                        MainMod.EndX = XCanvas2((XCord(CursorX - 1) + (pulup)))
                        MainMod.EndY = ChLCY
                        sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        MainMod.EndX = XCanvas2((XCord(CursorX - 1) + (pulup) + (JmpLoc(SelSet(CursorX)))))
                        MainMod.EndY = YCanvas2((HgJ2(SelSet(CursorX)) + HvJ2(SelSet(CursorX))))
                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        'With straight grade 
                        Dim GeWidth As Single
                        Dim GEx As Single = (XCord(CursorX - 1) + pulup) 'Start of the DH grade line
                        ' The second control point is lowered by half the invert drop across the
                        ' jump, as for the HGL.
                        ChLCY = YCanvas2(HgJ1(SelSet(CursorX)) + HvJ1(SelSet(CursorX)) - (SLInv(SelSet(CursorX)) * JmpLen(SelSet(CursorX)) * 0.5))
                        MainMod.EndY = YCanvas2((HgJ1(SelSet(CursorX)) + HvJ1(SelSet(CursorX))))
                        ChLIX = XCanvas2((GEx + JmpLoc(SelSet(CursorX)) + (JmpLen(SelSet(CursorX)) * 0.5)))
                        ChLIY = YCanvas2(HgJ2(SelSet(CursorX)) + HvJ2(SelSet(CursorX)))
                        ChLCX = ChLIX
                        GeWidth = XCanvas2(GEx + JmpLoc(SelSet(CursorX)) + JmpLen(SelSet(CursorX)))
                        sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(GeWidth, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        If LType(SelSet(CursorX)) = 3 Then
                            UpstreamChnTransEGL(intlpUp2)
                        Else
                            MainMod.EndX = XCanvas2((XCord(CursorX) - intlpUp2)) 'Shifts the pt to the left to close the elbow
                            MainMod.EndY = YCanvas2(EgU(SelSet(CursorX)))
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If
                    Else
                        ' Without a jump, the path curves from the downstream junction's EgJa to
                        ' EgD and then runs straight to EgU. A last line starts at EgD at the
                        ' downstream end.
                        If DnsLn(SelSet(CursorX)) > 0 Then
                            If Inltype(DnsLn(SelSet(CursorX))) = 8 Then
                                CurrentX = XCanvas2((XCord(CursorX - 1))) 'used for a no drop jump j with a null inlet (same point as hor line)
                            Else
                                CurrentX = XCanvas2((XCord(CursorX - 1) + (0.5 * intlp2)))
                            End If
                            If LType(DnsLn(SelSet(CursorX))) = 3 Then
                                CurrentY = YCanvas2(EgD(SelSet(CursorX)))
                            Else
                                CurrentY = YCanvas2(EgJa(DnsLn(SelSet(CursorX))))
                            End If
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            ChLIY = CurrentY
                            If Inltype(DnsLn(SelSet(CursorX))) = 8 Then
                                ChLIX = XCanvas2((XCord(CursorX - 1) + (0.5 * intlp2)))
                            Else
                                ChLIX = XCanvas2((XCord(CursorX - 1) + (0.75 * intlp2)))
                            End If
                            ChLCY = YCanvas2(EgD(SelSet(CursorX)))
                            ChLCX = ChLIX
                            MainMod.EndX = XCanvas2((XCord(CursorX - 1) + (intlp2)))
                            MainMod.EndY = ChLCY
                            sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            If LType(SelSet(CursorX)) = 3 Then
                                UpstreamChnTransEGL(intlpUp2)
                            Else
                                MainMod.EndX = XCanvas2((XCord(CursorX) - intlpUp2)) 'moves the starting point 1 foot and the width, 1 foot over
                                MainMod.EndY = YCanvas2(EgU(SelSet(CursorX)))
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If
                        Else
                            CurrentX = XCanvas2(XCord(CursorX - 1))
                            CurrentY = YCanvas2(EgD(SelSet(CursorX)))
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            If LType(SelSet(CursorX)) = 3 Then
                                UpstreamChnTransEGL(intlpUp2)
                            Else
                                MainMod.EndX = XCanvas2((XCord(CursorX) - intlpUp2)) 'moves the starting point 1 foot and the width, 1 foot over
                                MainMod.EndY = YCanvas2(EgU(SelSet(CursorX)))
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If
                        End If
                    End If
                    ' Pipe lines close with a curve to EgJa. The control points are written in the
                    ' opposite variable order to the HGL's, but the first still sits at EgU height
                    ' and the second at EgJa, so the shape is the same S-curve.
                    If LType(SelSet(CursorX)) <> 3 Then
                        ChLCY = YCanvas2(EgU(SelSet(CursorX)))
                        ChLCX = XCanvas2(XCord(CursorX) - (0.5 * intlpUp2))
                        ChLIY = YCanvas2(EgJa(SelSet(CursorX)))
                        ChLIX = ChLCX
                        If Inltype(SelSet(CursorX)) = 7 Or Inltype(SelSet(CursorX)) = 8 Then
                            MainMod.EndX = XCanvas2(XCord(CursorX))
                        Else
                            MainMod.EndX = XCanvas2(XCord(CursorX) + (0.5 * intlpUp2))
                        End If
                        MainMod.EndY = ChLIY
                        sData = sData & " C " & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    End If
                    PulSpan.Data = Geometry.Parse(sData)
                    Canvas2.Children.Add(PulSpan)

                End If  'this is the conditional if is not selected
            End If 'v30-1 adde a conditional if here for the HGLs and EGLs- do not draw them if not CURRENT

            ' Insert the Hydraulic Grade Line for the other lines 
            'Procedure modified for HGL and WUP 5/11/07
            If NLines = 1 Then 'D/S line exists and NLines just = 1
                ' Single-line extras: a stub of the downstream line, stubs of the lines draining
                ' into the selected one, and sections for lines that share its downstream line.
                ' With one line the outer loop runs once, so this block runs once.
                Dim SelLine As Integer
                Dim SLMult As Single
                Dim InvU2 As Single
                Dim InvD2 As Single
                Dim HvU2 As Single
                Dim HvD2 As Single
                Dim Span As Single
                Dim LineTRCC As Shapes.Path
                Dim ChLIX, ChLCX, ChLIY, ChLCY As Single
                ' Draw the 3d Line - add pulse rectangle if  Prof3DOn = True   
                If DnsLn(SelSet(CursorX)) <> 0 Then
                    ' Downstream line inverts. If either is zero, both are set to the selected
                    ' line's downstream invert, which gives a flat stub at the junction.
                    InvU2 = InvU(DnsLn(SelSet(CursorX))) 'selected Line Upstream Grade
                    InvD2 = InvD(DnsLn(SelSet(CursorX))) 'selected Line Downstream Grade
                    If InvU2 = 0 Or InvD2 = 0 Then 'This condition would have the D/S inlet on a chain
                        InvU2 = InvD(SelSet(CursorX))
                        InvD2 = InvU2
                    End If
                    LineTRCC = New System.Windows.Shapes.Path 'DnLine polyline
                    LineTRCC.ToolTip = "Line " & DnsLn(SelSet(CursorX)).ToString & " - " & LId(DnsLn(SelSet(CursorX)))
                    ' PRpls switches to the downstream line's rise for the rest of this block.
                    If PRise(DnsLn(SelSet(CursorX))) = 0 Then
                        PRpls = MnPS / InchesPerFt 'activation of MnPS puts the pulse pipe MnPS ft below the lowest invert (14.03)
                        If Prof3DOn = False Then LineTRCC.StrokeDashArray = LineDashArray
                    Else
                        PRpls = PRise(DnsLn(SelSet(CursorX)))
                    End If
                    ' RlcDn is recomputed from the downstream line's structure; types 7 and 8 take
                    ' none.
                    Select Case Inltype(DnsLn(SelSet(CursorX)))
                        Case 7, 8 'wier and other non pipe inlets
                            RlcDn = 0
                        Case Else
                            RlcDn = DStrLen * 0.5 'added 11.05 for dn line because PSpan is zero 
                            'cannot offset greater than RlcDn/2, so if PSpan is greater than it see line below  is no more than STrLen if less than 10 feet otherwise its 2x5 feet
                            If PSpan(DnsLn(SelSet(CursorX))) >= DStrLen Then RlcDn = DStrLen * 0.75    '6/25'12
                    End Select
                    ConnectingScanIndex = (DnsLn(SelSet(CursorX)))
                    ' AdjHd is the shown stub length. It is the reach projected by the cosine of
                    ' the selected line's angle, capped at Scx - RlcDn so it fits the extra
                    ' spacing left of zero, and rounded to an integer. It becomes zero when
                    ' negative or when the angle exceeds 45 degrees. Example: reach 300 at 30
                    ' degrees with Scx 20 and RlcDn 2 gives 18; reach 10 at 0 degrees gives 10.
                    If ReachLengths(ConnectingScanIndex) * Math.Cos(Math.Abs(Ang(SelSet(CursorX))) * Math.PI / 180) > Scx - RlcDn Then
                        AdjHd = CInt(Scx - RlcDn)
                    Else
                        AdjHd = CInt(ReachLengths(ConnectingScanIndex) * Math.Cos(Math.Abs(Ang(SelSet(CursorX))) * Math.PI / 180))
                    End If
                    If AdjHd < 0 Or Math.Abs(Ang(SelSet(CursorX))) > 45 Then AdjHd = 0 'ensures the line does not go backwards


                    'Reset Grade if there are blanks and assign HvU(2) and HvD(2)
                    'Set up HvDn line grades from HvU(2) and HvD2
                    If EndElevations(DnsLn(SelSet(CursorX))) = 0 Then 'DnsLine Upstream Grade
                        ' Downstream line grades, with the usual MCV + invert + rise fallback when
                        ' a stored elevation is zero.
                        HvU2 = MCV + InvU2 + PRpls
                    Else
                        HvU2 = EndElevations(DnsLn(SelSet(CursorX)))
                    End If

                    If GroundElevationDown(DnsLn(SelSet(CursorX))) = 0 Then 'DnsLine Downstream Grade
                        HvD2 = MCV + InvD2 + PRpls
                    Else
                        HvD2 = GroundElevationDown(DnsLn(SelSet(CursorX)))
                    End If

                    'Draw the Ground Surface Polyline if ProfGrndOn = True 
                    If AdjHd > 0 Then
                        ' When there is a stub to show, the downstream line's ground is drawn
                        ' first, styled like the main ground and dashed if either of its grades is
                        ' a fallback.
                        ColumnIndex = DnsLn(SelSet(CursorX))
                        Dim LineDashDN As New Shapes.Path 'Dash Array used (may not be needed)
                        If EndElevations(ColumnIndex) = 0 Or GroundElevationDown(ColumnIndex) = 0 Then LineDashDN.StrokeDashArray = LineDashArray
                        sData = ""
                        If Prof3DOn = True And ProfGrndOn = True Then
                            If LType(ColumnIndex) = 3 Then
                                LineDashDN.Fill = ChnlBrushProf
                                LineDashDN.Opacity = 0.9
                            Else
                                LineDashDN.Fill = EmbankBrush ' darkolivegreen
                                LineDashDN.Opacity = 0.8
                            End If
                            LineDashDN.StrokeThickness = 0
                        Else
                            LineDashDN.Stroke = Brushes.DarkGreen
                            LineDashDN.StrokeThickness = 4
                            LineDashDN.Opacity = 0.7
                        End If
                        If SurfaceON = True Then 'add Grnd surface if SurfaceON=True
                            ' The walk starts at zero on the selected line's first surface
                            ' elevation and moves leftward over the downstream line's surface. ct
                            ' counts points with positive elevation and is used as the index of
                            ' the last point. Offsets are measured back from that last station and
                            ' capped at AdjHd + RlcDn, where the walk stops. Example: stations 0,
                            ' 50 and 100 with a cap of 20 give an offset of 50, capped to 20, and
                            ' the walk stops.
                            CurrentX = XCanvas2(0)
                            CurrentY = YCanvas2(ProfileElevations(SelSet(1), 0)) + LineDashDN.StrokeThickness * 0.5
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            Dim ct As Integer = -1
                            Dim offset As Double = 0.0
                            'CurrentX loacted at the last left terrain point as the origin for street line
                            For ConnectingScanIndex = 0 To MaxGndPts ' search the number of points in the pipe for the index
                                If ProfileElevations(DnsLn(SelSet(1)), ConnectingScanIndex) > 0 Then ' find the existing pipes in the tract
                                    ct = ct + 1 ' define dimension for the horizantal distances
                                End If
                            Next
                            Dim current As Integer = ct - 1
                            For ConnectingScanIndex = current To 0 Step -1
                                offset = ProfileStations(DnsLn(SelSet(1)), ct) - ProfileStations(DnsLn(SelSet(1)), ConnectingScanIndex)
                                If offset > AdjHd + RlcDn Then
                                    offset = AdjHd + RlcDn
                                End If
                                MainMod.EndX = XCanvas2(0 - offset)
                                MainMod.EndY = YCanvas2(ProfileElevations(DnsLn(SelSet(1)), ConnectingScanIndex)) + LineDashDN.StrokeThickness * 0.5
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                If offset = AdjHd + RlcDn Then
                                    Exit For
                                End If
                            Next
                        Else
                            ' With no surface, a straight line runs from the structure face (two
                            ' HalfWidth for a weir) at HvU2 to the stub end, with the grade
                            ' interpolated linearly. Example: HvU2 110, HvD2 100, reach 200 and
                            ' AdjHd 18 give 109.1.
                            If Inltype(DnsLn(SelSet(1))) = 7 Then CurrentX = XCanvas2(0 - (HalfWidth * 2)) Else CurrentX = XCanvas2(0 - RlcDn)
                            CurrentY = YCanvas2(HvU2) + LineDashDN.StrokeThickness * 0.5
                            MainMod.EndX = XCanvas2(0 - RlcDn - AdjHd)
                            MainMod.EndY = YCanvas2(HvU2 - (HvU2 - HvD2) / ReachLengths(ColumnIndex) * AdjHd) + LineDashDN.StrokeThickness * 0.5
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                        End If  'end of surfaceon loop
                        ' The 3D band is closed down to the stub's pipe top (the invert for
                        ' channels), falling by AdjHd * SLInv, and back to the face.
                        If Prof3DOn = True And ProfGrndOn = True Then
                            If LType(ColumnIndex) = 3 Then
                                MainMod.EndY = YCanvas2(InvU2 - (AdjHd * SLInv(ColumnIndex))) + 1 'moved down a little so pipe does not overlap the 3D rect outline
                            Else
                                MainMod.EndY = YCanvas2(InvU2 + PRpls - (AdjHd * SLInv(ColumnIndex))) + 2 'moved down a little so pipe does not overlap the 3DRect outline
                            End If
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            MainMod.EndX = CurrentX
                            If LType(ColumnIndex) = 3 Then
                                MainMod.EndY = YCanvas2(InvU2) + 1
                            Else
                                MainMod.EndY = YCanvas2(InvU2 + PRpls) + 2 'ver 26.00 increased to 2 from 1 (matching top)
                            End If
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                        End If
                        LineDashDN.Data = Geometry.Parse(sData)
                        Canvas2.Children.Add(LineDashDN)
                        If SurfaceONEx = True Then  'draw the tin surface if it is selected for the ds line
                            ' Existing surface for the stub, walked the same way and drawn above
                            ' the proposed band.
                            LineDashDN = New Shapes.Path
                            LineDashDN.StrokeDashArray = LineDashArray
                            sData = ""
                            LineDashDN.Stroke = TINColorEx
                            LineDashDN.StrokeThickness = 2
                            LineDashDN.Opacity = 0.8
                            CurrentX = XCanvas2(0)
                            CurrentY = YCanvas2(ProfileElevationsEx(SelSet(1), 0)) + LineDashDN.StrokeThickness * 0.5
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            Dim ct As Integer = -1
                            Dim offset As Double = 0.0
                            For ConnectingScanIndex = 0 To MaxGndPts ' search the number of points in the pipe for the index
                                If ProfileElevationsEx(DnsLn(SelSet(1)), ConnectingScanIndex) > 0 Then ' find the existing pipes in the tract
                                    ct = ct + 1 ' define dimension for the horizantal distances
                                End If
                            Next
                            Dim current As Integer = ct - 1
                            For ConnectingScanIndex = current To 0 Step -1
                                offset = ProfileStationsEx(DnsLn(SelSet(1)), ct) - ProfileStationsEx(DnsLn(SelSet(1)), ConnectingScanIndex)
                                If offset > AdjHd + RlcDn Then
                                    offset = AdjHd + RlcDn
                                End If
                                MainMod.EndX = XCanvas2(0 - offset)
                                MainMod.EndY = YCanvas2(ProfileElevationsEx(DnsLn(SelSet(1)), ConnectingScanIndex)) + LineDashDN.StrokeThickness * 0.5
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                If offset = AdjHd + RlcDn Then
                                    Exit For
                                End If
                            Next
                            LineDashDN.Data = Geometry.Parse(sData)
                            Canvas2.Children.Add(LineDashDN)
                        End If

                        sData = ""

                        ' Pipe stub: from the pipe top at the face out to the stub end, dropping
                        ' by AdjHd * SLInv, then down to the invert and back to the face invert.
                        ' Example: InvU2 100, rise 2, AdjHd 18 and SLInv 0.01 give 101.82 and
                        ' 99.82 at the far end.
                        If LType(ColumnIndex) <> 3 Then
                            If Prof3DOn = True Then
                                If LType(ColumnIndex) = 1 Then
                                    LineTRCC.Stroke = Brushes.Gray
                                    LineTRCC.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                                    LineTRCC.StrokeThickness = 1
                                Else
                                    Select Case LType(ColumnIndex)
                                        Case 0, 2
                                            LineTRCC.Fill = LineBrush 'or if LtType(LineNo)= 2, b =BlueViolet
                                        Case 4  'arch profile line color
                                            LineTRCC.Fill = LineBrushArchProf
                                    End Select
                                    LineTRCC.Stroke = Brushes.Gray
                                    LineTRCC.StrokeThickness = 1
                                End If
                            Else
                                LineTRCC.Stroke = LineColor
                                LineTRCC.StrokeThickness = 2
                            End If
                            'added here to add the small 1.75 ellipse
                            If Prof3DOn = True And LType(ColumnIndex) <> 1 And DStrType = "Cir" And LType(SelSet(1)) <> 3 Then
                                ' Small end ellipse at the face for round 3D lines, unless the
                                ' selected line is a channel. It reaches to zero when the
                                ' downstream structure is type 8.
                                Dim Cir175 As New Shapes.Ellipse 'bottom horizontal line to support the selection of the line
                                Select Case LType(ColumnIndex)
                                    Case 0, 2 'Case Added 11.05
                                        Cir175.Fill = LineBrush
                                    Case 4  'Case Added 11.05
                                        Cir175.Fill = LineBrushArchProf
                                End Select
                                Cir175.Stroke = Brushes.Gray
                                Cir175.StrokeThickness = 1
                                CurrentY = YCanvas2(InvU2)
                                MainMod.EndY = YCanvas2(InvU2 + PRpls)
                                CurrentX = XCanvas2(0 - RlcDn)
                                If Inltype(DnsLn(SelSet(1))) = 8 Then
                                    MainMod.EndX = XCanvas2(0)
                                Else
                                    MainMod.EndX = XCanvas2(0 - RlcDn - (PRpls * Vert))
                                End If
                                Cir175.Height = CurrentY - MainMod.EndY
                                Cir175.Width = Math.Abs(CurrentX - MainMod.EndX)
                                Canvas.SetLeft(Cir175, CurrentX - (Cir175.Width * 0.5))
                                Canvas.SetTop(Cir175, MainMod.EndY)
                                Canvas2.Children.Add(Cir175)
                            End If
                            ' Determine the Downstream line path from HvU(2) to HvD2
                            CurrentX = XCanvas2(0 - RlcDn)
                            CurrentY = YCanvas2(InvU2 + PRpls)
                            MainMod.EndX = XCanvas2(0 - RlcDn - AdjHd)
                            MainMod.EndY = YCanvas2(InvU2 + PRpls - (AdjHd * SLInv(ColumnIndex)))
                            sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            MainMod.EndY = YCanvas2(InvU2 - (AdjHd * SLInv(ColumnIndex))) 'point at DnLine departure
                            sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            ' For a weir with InlEdge 2, the bottom edge ends one rise right of
                            ' the face.
                            If Inltype(ColumnIndex) = 7 And InlEdge(ColumnIndex) = 2 Then
                                MainMod.EndX = XCanvas2((0 - RlcDn + PRise(ColumnIndex))) 'used for weir on US (away from ) flange 
                            Else
                                MainMod.EndX = XCanvas2(0 - RlcDn)
                            End If
                            MainMod.EndY = YCanvas2(InvU2)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            'Gray Fill Outline line for 3D
                            LineTRCC.Data = Geometry.Parse(sData)
                            Canvas2.Children.Add(LineTRCC)
                        Else 'try adding the Dn Inverts
                            'for the 3D case (pipe body)
                            If ProfGrndOn = True Then
                                LineTRCC.Stroke = Brushes.DarkGoldenrod
                            Else
                                LineTRCC.Stroke = Brushes.YellowGreen
                            End If
                            LineTRCC.Opacity = 0.7
                            LineTRCC.StrokeThickness = 8
                            sData = ""
                            ' Channel stub: a thick stroke along the downstream invert.
                            ' OnlyOneStreet, set in this iteration's 3D ground step, decides where
                            ' the vertical start goes: at InvU2 left of the face, or at the
                            ' selected line's downstream invert right of it.
                            If OnlyOneStreet = True Then 'American model DnLn moved to Invu if prev line is earlier in sequence
                                CurrentX = XCanvas2(0 - RlcDn) - (LineTRCC.StrokeThickness * 0.5)
                                CurrentY = YCanvas2(InvU2)
                            Else 'other modelers adjust the channel to the back invert height
                                CurrentX = XCanvas2(0 - RlcDn) + (LineTRCC.StrokeThickness * 0.5)
                                CurrentY = YCanvas2(InvD(SelSet(1)))
                            End If
                            MainMod.EndX = CurrentX
                            MainMod.EndY = YCanvas2(InvU2) + (LineTRCC.StrokeThickness * 0.5)
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                            MainMod.EndX = XCanvas2(0 - RlcDn - AdjHd)
                            MainMod.EndY = YCanvas2(InvU2 - (AdjHd * SLInv(ColumnIndex))) + (LineTRCC.StrokeThickness * 0.5)
                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                            LineTRCC.Data = Geometry.Parse(sData)
                            Canvas2.Children.Add(LineTRCC)
                        End If
                    Else 'no downstream length shown - draw the pulse chamber only
                        ' With no stub length, only the downstream line's section is drawn at the
                        ' junction. It is centred RlcDn * cos(Ang) left of zero and is rise *
                        ' sin²(Ang) wide, using the selected line's angle. Example: 90 degrees
                        ' gives the full rise, and 45 degrees gives half.
                        SelLine = SelSet(1)
                        ColumnIndex = DnsLn(SelLine)
                        ' Span is the downstream line's span, defaulting to the rise and capped at
                        ' two RlcDn. Only DrawArchSection, for arch lines, receives it.
                        Span = PSpan(ColumnIndex)
                        If Span = 0 Then Span = PRpls
                        If Span > 2 * RlcDn Then Span = 2 * RlcDn
                        CurrentX = XCanvas2(0 - RlcDn * Math.Cos(Ang(SelLine) * Math.PI / 180))
                        ' sin² here, where side inflows in the main loop use sin, so a section at
                        ' 45 degrees is half the rise wide.
                        MainMod.EndX = XCanvas2(0 - RlcDn * Math.Cos(Ang(SelLine) * Math.PI / 180) + PRpls * Math.Pow(Math.Sin(Ang(SelLine) * Math.PI / 180), 2))
                        CurrentY = YCanvas2(InvU2 + PRpls)
                        MainMod.EndY = YCanvas2(InvU2)
                        If LType(ColumnIndex) = 1 Then ' Rectangular Pipe
                            Dim PulsRectF As New System.Windows.Shapes.Rectangle
                            If Prof3DOn = True Then
                                PulsRectF.Fill = Brushes.LightGray
                                PulsRectF.Stroke = Brushes.Gray
                                PulsRectF.StrokeThickness = 2
                            Else
                                PulsRectF.Stroke = LineColor
                                PulsRectF.StrokeThickness = 2
                            End If
                            If Ang(ColumnIndex) < 0 And ProfReversed = False Or Ang(ColumnIndex) > 0 And ProfReversed = True Then
                                PulsRectF.Fill = Nothing
                                PulsRectF.StrokeDashArray = LineDashArray
                                PulsRectF.StrokeThickness = 1
                            End If
                            PulsRectF.Height = MainMod.EndY - CurrentY
                            PulsRectF.Width = Math.Abs(MainMod.EndX - CurrentX)
                            Canvas.SetLeft(PulsRectF, CurrentX - (PulsRectF.Width * 0.5))
                            Canvas.SetTop(PulsRectF, CurrentY)
                            Canvas2.Children.Add(PulsRectF)
                        ElseIf LType(ColumnIndex) <> 3 Then
                            If LType(ColumnIndex) = 4 Then
                                DrawArchSection(ColumnIndex, 0, Span, PRpls, RlcDn, Ang(SelLine), False, "minus")
                            Else
                                Dim PulsELF As New System.Windows.Shapes.Ellipse
                                If Prof3DOn = True Then
                                    PulsELF.Fill = Brushes.LightGray
                                    PulsELF.Stroke = Brushes.Gray
                                    PulsELF.StrokeThickness = 2
                                Else
                                    PulsELF.Stroke = LineColor
                                    PulsELF.StrokeThickness = 2
                                End If
                                If Ang(SelLine) < 0 And ProfReversed = False Or Ang(SelLine) > 0 And ProfReversed = True Then
                                    PulsELF.Fill = Nothing
                                    PulsELF.StrokeDashArray = LineDashArray
                                    PulsELF.StrokeThickness = 1
                                End If
                                PulsELF.Height = MainMod.EndY - CurrentY
                                PulsELF.Width = Math.Abs(MainMod.EndX - CurrentX)
                                Canvas.SetLeft(PulsELF, CurrentX - (PulsELF.Width * 0.5))
                                Canvas.SetTop(PulsELF, CurrentY)
                                Canvas2.Children.Add(PulsELF)
                            End If
                        End If
                    End If
                    ' Downstream grade lines need current results and positive flow in the
                    ' downstream line.
                    If ResultsAreCurrent = True And QCh(DnsLn(SelSet(CursorX))) > 0 Then

                        'draws HGLine Profile on DnLine depending on inlet type
                        If ProfHGLOn = True Then

                            'Draw the one HGL line as two polylines with a point at the junctions.
                            Dim PolyLineDn As New System.Windows.Shapes.Path
                            sData = ""
                            PolyLineDn.Stroke = Brushes.DodgerBlue
                            PolyLineDn.StrokeThickness = 3
                            ' The HGL stub starts at the stub end at the grade interpolated over
                            ' AdjHd: HgUp - (HgUp - HgDn) / reach * AdjHd. A channel curves into
                            ' the selected line's HgDn at the face. A pipe runs to HgUp at the
                            ' face (one rise left of zero for a weir) and then curves to HgJa just
                            ' past zero.
                            CurrentX = XCanvas2(0 - RlcDn - AdjHd)
                            CurrentY = YCanvas2((HgUp(DnsLn(SelSet(CursorX))) - ((HgUp(DnsLn(SelSet(CursorX))) - HgDn(DnsLn(SelSet(CursorX)))) / ReachLengths(DnsLn(SelSet(CursorX))) * AdjHd)))
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            If LType(DnsLn(SelSet(CursorX))) = 3 Then
                                Dim constchlslope As Single = (HgUp(DnsLn(SelSet(CursorX))) - HgDn(DnsLn(SelSet(CursorX)))) / ReachLengths(DnsLn(SelSet(CursorX)))
                                ChLIY = YCanvas2((HgUp(DnsLn(SelSet(CursorX))) - constchlslope * AdjHd * 0.5))
                                ChLIX = XCanvas2((0 - RlcDn - AdjHd * 0.5))
                                ChLCY = YCanvas2((HgDn(SelSet(CursorX)) - constchlslope * AdjHd * 0.5))
                                ChLCX = ChLIX
                                MainMod.EndX = XCanvas2(0 - RlcDn) - PolyLineDn.StrokeThickness * 0.5
                                MainMod.EndY = YCanvas2(HgDn(SelSet(CursorX)))
                                sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            Else
                                If Inltype(DnsLn(SelSet(CursorX))) = 7 Then
                                    MainMod.EndX = XCanvas2(0 - PRise(DnsLn(SelSet(CursorX))))
                                Else
                                    MainMod.EndX = XCanvas2(0 - RlcDn)
                                End If
                                MainMod.EndY = YCanvas2(HgUp(DnsLn(SelSet(CursorX))))
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                ChLIY = MainMod.EndY
                                If Inltype(DnsLn(SelSet(CursorX))) = 7 Then
                                    ChLIX = XCanvas2(0 - (0.5 * PRise(DnsLn(SelSet(CursorX)))))
                                Else
                                    ChLIX = XCanvas2(0 - (0.5 * RlcDn))
                                End If
                                ChLCY = YCanvas2(HgJa(DnsLn(SelSet(CursorX))))
                                MainMod.EndY = ChLCY
                                ChLCX = ChLIX
                                If Inltype(DnsLn(SelSet(CursorX))) = 7 Then
                                    MainMod.EndX = XCanvas2(0)
                                Else
                                    MainMod.EndX = XCanvas2(0 + (0.5 * RlcDn)) 'change the location ot HgLine in terms of feet
                                End If
                                sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If
                            'stays put drawing to here
                            If LType(DnsLn(SelSet(CursorX))) = 3 Then
                                ' For a downstream channel, the HGL closes down to the invert
                                ' along the stub and back up, and the shape is filled as water.
                                PolyLineDn.Fill = Brushes.DodgerBlue
                                PolyLineDn.Opacity = 0.7
                                MainMod.EndX = XCanvas2(0 - RlcDn) - PolyLineDn.StrokeThickness * 0.5
                                MainMod.EndY = YCanvas2(InvU(ColumnIndex)) - (PolyLineDn.StrokeThickness * 0.5)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                MainMod.EndX = XCanvas2(0 - RlcDn - AdjHd) + (PolyLineDn.StrokeThickness * 0.5)
                                MainMod.EndY = YCanvas2((InvU(ColumnIndex) - (AdjHd * SLInv(ColumnIndex))))
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                MainMod.EndY = CurrentY
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If

                            PolyLineDn.Data = Geometry.Parse(sData)
                            Canvas2.Children.Add(PolyLineDn)
                            'Add the Downstream HGLine Jump j
                            If Inltype(DnsLn(SelSet(CursorX))) = 7 And WeirOvertop(DnsLn(SelSet(CursorX))) = 1 Then
                                ' Overtopping over a downstream weir, where DHead is the junction
                                ' grade above the crest. The shape rises DHead at zero and runs
                                ' left two HalfWidth. It then runs to the stub end lowered by
                                ' Grade, the ground drop over AdjHd, drops DHead, and returns to
                                ' the crest at zero.
                                Dim DHead As Single = (HgJa(DnsLn(SelSet(CursorX))) - WeirElev(DnsLn(SelSet(CursorX))))
                                Dim Grade As Single = (HvU2 - HvD2) / ReachLengths(ColumnIndex) * AdjHd
                                Dim BottomPt As Single = WeirElev(DnsLn(SelSet(CursorX)))
                                If DHead > 0 Then
                                    Dim PolyLineOvr As New System.Windows.Shapes.Path
                                    PolyLineOvr.ToolTip = "Overtopping Flow"
                                    PolyLineOvr.StrokeThickness = 3
                                    PolyLineOvr.Fill = Brushes.DodgerBlue
                                    PolyLineOvr.Opacity = 0.7
                                    CurrentX = XCanvas2(0)
                                    CurrentY = YCanvas2(BottomPt)
                                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                    MainMod.EndX = CurrentX
                                    MainMod.EndY = YCanvas2(BottomPt + DHead)
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                    MainMod.EndX = XCanvas2(0 - HalfWidth * 2)
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                    MainMod.EndY = YCanvas2(BottomPt + DHead - Grade)
                                    MainMod.EndX = XCanvas2(0 - RlcDn - AdjHd)
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                    MainMod.EndY = YCanvas2(BottomPt - Grade)
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                    sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                                    PolyLineOvr.Data = Geometry.Parse(sData)
                                    Canvas2.Children.Add(PolyLineOvr)
                                End If
                            End If
                        End If
                        'Draw teh downstream portion of the EGL if selected
                        If ProfEGLOn = True Then
                            ' The EGL stub uses the same construction with EgU, EgD and EgJa,
                            ' drawn thin and dashed.
                            Dim PolyLineDnEGL As New System.Windows.Shapes.Path
                            sData = ""
                            'Draw One DS EGL Line 
                            PolyLineDnEGL.Stroke = Brushes.Black
                            PolyLineDnEGL.StrokeThickness = 1 '2 changed in rev 30.00 and added dashes so egl and hg line is separate from sanitary line
                            PolyLineDnEGL.StrokeDashArray = LineDashArray
                            CurrentX = XCanvas2(0 - RlcDn - AdjHd)
                            CurrentY = YCanvas2((EgU(DnsLn(SelSet(CursorX))) - ((EgU(DnsLn(SelSet(CursorX))) - EgD(DnsLn(SelSet(CursorX)))) / ReachLengths(DnsLn(SelSet(CursorX))) * AdjHd)))
                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            If LType(DnsLn(SelSet(CursorX))) = 3 Then
                                Dim ChLSpan As Single = (EgU(DnsLn(SelSet(CursorX))) - EgD(DnsLn(SelSet(CursorX)))) / ReachLengths(DnsLn(SelSet(CursorX)))
                                ChLIY = YCanvas2((EgU(DnsLn(SelSet(CursorX))) - ChLSpan * AdjHd * 0.5))
                                ChLIX = XCanvas2((0 - RlcDn - AdjHd * 0.5))
                                ChLCY = YCanvas2((EgD(SelSet(CursorX)) - ChLSpan * AdjHd * 0.5))
                                ChLCX = ChLIX
                                MainMod.EndX = XCanvas2(0 - RlcDn)
                                MainMod.EndY = YCanvas2(EgD(SelSet(CursorX)))
                                sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            Else
                                If Inltype(DnsLn(SelSet(CursorX))) = 7 Then
                                    MainMod.EndX = XCanvas2(0 - PRise(DnsLn(SelSet(CursorX))))
                                Else
                                    MainMod.EndX = XCanvas2(0 - RlcDn)
                                End If
                                MainMod.EndY = YCanvas2(EgU(DnsLn(SelSet(CursorX))))
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                ChLIY = MainMod.EndY
                                If Inltype(DnsLn(SelSet(CursorX))) = 7 Then
                                    ChLIX = XCanvas2((0 - (0.5 * PRise(DnsLn(SelSet(CursorX))))))
                                Else
                                    ChLIX = XCanvas2(0 - (0.5 * RlcDn))
                                End If
                                ChLCY = YCanvas2(EgJa(DnsLn(SelSet(CursorX))))
                                MainMod.EndY = ChLCY
                                ChLCX = ChLIX
                                If Inltype(DnsLn(SelSet(CursorX))) = 7 Then
                                    MainMod.EndX = XCanvas2(0)
                                Else
                                    MainMod.EndX = XCanvas2((0 + (0.5 * RlcDn)))
                                End If
                                sData = sData + " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If
                            PolyLineDnEGL.Data = Geometry.Parse(sData)
                            Canvas2.Children.Add(PolyLineDnEGL)

                        End If
                    End If
                End If

                'Draw The U/S Line 
                SLMult = 1
                ' Upstream stubs for every later-numbered line draining into the selected line.
                ' SLMult, fixed at 1, is the opacity given to their 3D shapes.
                For ConnectingScanIndex = SelSet(1) + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = SelSet(1) Then
                        Dim LineTRCS As New System.Windows.Shapes.Path 'Vert size per incet line polyline
                        LineTRCS.ToolTip = "Line " & ConnectingScanIndex.ToString & " - " & LId(ConnectingScanIndex)
                        If PRise(ConnectingScanIndex) = 0 Then
                            PRpls = MnPS / InchesPerFt
                            If Prof3DOn = False Then LineTRCS.StrokeDashArray = LineDashArray
                        Else
                            PRpls = PRise(ConnectingScanIndex)
                        End If

                        ' RlcUp is the selected line's upstream structure half-width; types 7 and
                        ' 8 take none.
                        Select Case Inltype(SelSet(1))
                            Case 7, 8
                                RlcUp = 0
                            Case Else
                                RlcUp = DStrLen * 0.5
                                If PSpan(SelSet(1)) >= DStrLen Then RlcUp = DStrLen * 0.75   'if PSpan > DStrLen then increase RlcUp
                        End Select

                        ' AdjHU is the upstream line's reach projected by its own angle, capped at
                        ' one spacing. It becomes zero when negative or when the angle exceeds 45
                        ' degrees.
                        If ReachLengths(ConnectingScanIndex) * Math.Cos(Math.Abs(Ang(ConnectingScanIndex)) * Math.PI / 180) > Scx Then
                            AdjHU = Scx
                        Else
                            AdjHU = CInt(ReachLengths(ConnectingScanIndex) * Math.Cos(Math.Abs(Ang(ConnectingScanIndex)) * Math.PI / 180))
                        End If
                        If AdjHU < 0 Or Math.Abs(Ang(ConnectingScanIndex)) > 45 Then AdjHU = 0 'Adjusts the US pipe so it does not leave too early
                        ' The stub is cut so it ends at the axis end BeginX + Scx * XTicks.
                        ' Example: upstream end 120, RlcUp 2, axis end 140 and a 20-unit stub give
                        ' 18.
                        If XCord(1) + AdjHU + RlcUp > BeginX + (Scx * XTicks) Then 'set the US line [AdjHU] to the downstream of the profile  
                            AdjHU = CInt((BeginX + (Scx * XTicks)) - XCord(1) - RlcUp)  'added 28.03 corects for longer profiles 
                        End If

                        ' Upstream line grades, with the MCV + invert + rise fallback when a
                        ' stored elevation is zero.
                        If EndElevations(ConnectingScanIndex) = 0 Then 'selected Line Upstream Grade
                            HvU2 = MCV + InvU(ConnectingScanIndex) + PRpls
                        Else
                            HvU2 = EndElevations(ConnectingScanIndex)
                        End If
                        If GroundElevationDown(ConnectingScanIndex) = 0 Then 'selected Line Downstream Grade
                            HvD2 = MCV + InvD(ConnectingScanIndex) + PRpls
                        Else
                            HvD2 = GroundElevationDown(ConnectingScanIndex)
                        End If
                        'Draw the Ground Surface Polyline if ProfGrndOn = True 
                        If AdjHU > 0 Then
                            Dim LineDashUS As New Shapes.Path 'Dash Array used (may not be needed)
                            If EndElevations(ConnectingScanIndex) = 0 Or GroundElevationDown(ConnectingScanIndex) = 0 Then LineDashUS.StrokeDashArray = LineDashArray
                            sData = ""
                            If Prof3DOn = True And ProfGrndOn = True Then
                                If LType(ConnectingScanIndex) = 3 Then
                                    LineDashUS.Fill = ChnlBrushProf
                                    LineDashUS.Opacity = 0.9
                                Else
                                    LineDashUS.Fill = EmbankBrush ' darkolivegreen
                                    LineDashUS.Opacity = 0.8
                                End If
                                LineDashUS.StrokeThickness = 0
                            Else
                                LineDashUS.Stroke = Brushes.DarkGreen
                                LineDashUS.StrokeThickness = 4
                                LineDashUS.Opacity = 0.7
                            End If
                            ' Proposed surface of the upstream line, starting at the junction,
                            ' with stations clipped to AdjHU + RlcUp.
                            If SurfaceON = True Then 'add Grnd surface if SurfaceON=True
                                Dim Sta As Single
                                CurrentX = XCanvas2(XCord(1))
                                CurrentY = YCanvas2(ProfileElevations(ConnectingScanIndex, 0)) + LineDashUS.StrokeThickness * 0.5
                                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                For ColumnIndex = 1 To MaxGndPts
                                    Sta = ProfileStations(ConnectingScanIndex, ColumnIndex)
                                    ' The first clipped station ends the walk, so the surface
                                    ' stops where the stub does.
                                    If Sta > AdjHU + RlcUp Then Sta = AdjHU + RlcUp
                                    MainMod.EndX = XCanvas2(XCord(1) + Sta)
                                    MainMod.EndY = YCanvas2(ProfileElevations(ConnectingScanIndex, ColumnIndex)) + LineDashUS.StrokeThickness * 0.5
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                    If Sta >= (AdjHU + RlcUp) Then Exit For 'stop at the end of the pipe
                                Next ColumnIndex
                            Else
                                ' With no surface, a straight ground line runs from HvD2 at the
                                ' face and rises by the ground slope over AdjHU.
                                CurrentX = XCanvas2(XCord(1) + RlcUp)
                                CurrentY = YCanvas2(HvD2) + LineDashUS.StrokeThickness * 0.5
                                MainMod.EndX = XCanvas2(XCord(1) + RlcUp + AdjHU)
                                MainMod.EndY = YCanvas2(HvD2 + ((HvU2 - HvD2) / ReachLengths(ConnectingScanIndex) * AdjHU)) + LineDashUS.StrokeThickness * 0.5
                                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                            End If
                            ' The 3D band is closed down to the pipe top (the invert for
                            ' channels), which rises by AdjHU * SLInv, and back to the face.
                            If Prof3DOn = True And ProfGrndOn = True Then
                                If LType(ConnectingScanIndex) = 3 Then
                                    MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + (AdjHU * SLInv(ConnectingScanIndex))) + 1 'moved down a little so pipe does not overlap the 3D rect outline
                                Else
                                    MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + PRpls + (AdjHU * SLInv(ConnectingScanIndex))) + 2 'moved down a little so pipe does not overlap the 3DRect outline
                                End If
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                MainMod.EndX = CurrentX
                                If LType(ConnectingScanIndex) = 3 Then
                                    MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex)) + 1
                                Else
                                    MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + PRpls) + 2 'ver 26.00 increased to 2 from 1 (matching top)
                                End If
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                            End If
                            LineDashUS.Data = Geometry.Parse(sData)
                            Canvas2.Children.Add(LineDashUS)
                            If SurfaceONEx = True Then  'draws underneath proposed surface
                                Dim Sta As Single
                                LineDashUS = New Shapes.Path
                                LineDashUS.StrokeDashArray = LineDashArray
                                sData = ""
                                LineDashUS.Stroke = TINColorEx
                                LineDashUS.StrokeThickness = 2
                                LineDashUS.Opacity = 0.8
                                CurrentX = XCanvas2(XCord(1))
                                CurrentY = YCanvas2(ProfileElevationsEx(ConnectingScanIndex, 0)) + LineDashUS.StrokeThickness * 0.5
                                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                For ColumnIndex = 1 To MaxGndPts
                                    Sta = ProfileStationsEx(ConnectingScanIndex, ColumnIndex)
                                    If Sta > AdjHU + RlcUp Then Sta = AdjHU + RlcUp
                                    MainMod.EndX = XCanvas2(XCord(1) + Sta)
                                    MainMod.EndY = YCanvas2(ProfileElevationsEx(ConnectingScanIndex, ColumnIndex)) + LineDashUS.StrokeThickness * 0.5
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                    If Sta >= (AdjHU + RlcUp) Then Exit For 'stop at the end of the pipe
                                Next ColumnIndex
                                LineDashUS.Data = Geometry.Parse(sData)
                                Canvas2.Children.Add(LineDashUS)
                            End If
                            sData = ""
                            ' Upstream pipe stub: from the top at the face out to the stub end,
                            ' rising by AdjHU * SLInv, then down to the invert and back to the
                            ' face invert.
                            If LType(ConnectingScanIndex) <> 3 Then
                                If Prof3DOn = True Then
                                    LineTRCS.Opacity = SLMult
                                    If LType(ConnectingScanIndex) = 1 Then
                                        LineTRCS.Stroke = Brushes.Gray
                                        LineTRCS.Fill = New SolidColorBrush(Color.FromRgb(232, 232, 232))
                                        LineTRCS.StrokeThickness = 1
                                    Else
                                        Select Case LType(ConnectingScanIndex) 'selection of profile line type style
                                            Case 0, 2 'Case Added 11.05
                                                LineTRCS.Fill = LineBrush 'or if LtType(LineNo)= 2, b =BlueViolet 
                                            Case 4  'Case Added 13.05 for a RCBC ARCH
                                                LineTRCS.Fill = LineBrushArchProf
                                        End Select
                                        LineTRCS.Stroke = Brushes.Gray
                                        LineTRCS.StrokeThickness = 1
                                    End If
                                Else
                                    LineTRCS.Stroke = LineColor
                                    LineTRCS.StrokeThickness = 2
                                End If
                                'added here to add the small 17.5 ellipse
                                If Prof3DOn = True And LType(ConnectingScanIndex) <> 1 And DStrType = "Cir" And LType(SelSet(1)) <> 3 Then
                                    ' Small end ellipse at the face. With a type 8 selected
                                    ' structure it reaches back to the junction itself.
                                    Dim Cir175 As New Shapes.Ellipse 'bottom horizontal line to support the selection of the line
                                    Select Case LType(ConnectingScanIndex) 'selection of profile line type style
                                        Case 0, 2 'Case Added 11.05
                                            Cir175.Fill = LineBrush 'or if LtType(LineNo)= 2, b =BlueViolet
                                        Case 4  'Case Added 135.05
                                            Cir175.Fill = LineBrushArchProf
                                    End Select

                                    Cir175.Stroke = Brushes.Gray
                                    Cir175.StrokeThickness = 1
                                    Cir175.Opacity = SLMult
                                    CurrentY = YCanvas2(InvD(ConnectingScanIndex))
                                    MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + PRpls)
                                    CurrentX = XCanvas2(XCord(1) + RlcUp)
                                    If Inltype(SelSet(1)) = 8 Then
                                        MainMod.EndX = XCanvas2(XCord(1)) 'matches with the point for the Jump j
                                    Else
                                        MainMod.EndX = XCanvas2(XCord(1) + RlcUp + (PRpls * Vert))
                                    End If
                                    Cir175.Height = CurrentY - MainMod.EndY
                                    Cir175.Width = Math.Abs(MainMod.EndX - CurrentX)
                                    Canvas.SetLeft(Cir175, CurrentX - (Cir175.Width * 0.5))
                                    Canvas.SetTop(Cir175, MainMod.EndY)
                                    Canvas2.Children.Add(Cir175)
                                End If

                                ' The stub's top starts one rise above the upstream line's
                                ' downstream invert at the face of the selected structure.
                                CurrentX = XCanvas2(XCord(1) + RlcUp)
                                CurrentY = YCanvas2(InvD(ConnectingScanIndex) + PRpls)
                                MainMod.EndX = XCanvas2(XCord(1) + RlcUp + AdjHU)
                                MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + PRpls + (AdjHU * SLInv(ConnectingScanIndex)))

                                'Determine the line path for the other lines, first draw the straight grade line
                                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + (AdjHU * SLInv(ConnectingScanIndex))) 'plot the pipe line 
                                sData = sData & " V " & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                MainMod.EndX = XCanvas2(XCord(1) + RlcUp)
                                MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex))
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                'Draw Polyline around cross section line (Connector Box) which Empties it self (exits at the bottom left hg
                                LineTRCS.Data = Geometry.Parse(sData)
                                Canvas2.Children.Add(LineTRCS)
                            Else
                                If ProfGrndOn = True Then
                                    LineTRCS.Stroke = Brushes.DarkGoldenrod
                                Else
                                    LineTRCS.Stroke = Brushes.YellowGreen
                                End If
                                LineTRCS.Opacity = 0.7
                                LineTRCS.StrokeThickness = 8
                                sData = ""
                                ' Channel stub. The vertical start uses the selected line's
                                ' upstream invert, left of the face, when it is at or above the
                                ' channel's downstream invert and OnlyOneStreet is False, or when
                                ' the selected line is itself a channel. Otherwise it starts at
                                ' the channel's own invert, right of the face.
                                If LType(SelSet(1)) <> 3 Then
                                    'change the base (invert elev) based on if the US line is a channel
                                    If InvU(SelSet(1)) >= InvD(ConnectingScanIndex) And OnlyOneStreet = False Then 'American model DnLn moved to Invu if prev line is earlier in sequence
                                        CurrentY = YCanvas2(InvU(SelSet(1)))
                                        CurrentX = XCanvas2(XCord(1) + RlcUp) - (LineTRCS.StrokeThickness * 0.5)
                                    Else 'other modelers adjust the channel to the back invert height
                                        CurrentY = YCanvas2(InvD(ConnectingScanIndex))
                                        CurrentX = XCanvas2(XCord(1) + RlcUp) + (LineTRCS.StrokeThickness * 0.5)
                                    End If
                                Else 'post downstream condition
                                    CurrentY = YCanvas2(InvU(SelSet(1)))
                                    CurrentX = XCanvas2(XCord(1) + RlcUp) - (LineTRCS.StrokeThickness * 0.5)
                                End If
                                MainMod.EndX = CurrentX
                                MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex)) + (LineTRCS.StrokeThickness * 0.5)
                                sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                MainMod.EndX = XCanvas2((XCord(1) + RlcUp + AdjHU)) 'does not add in PSpan here so grade line props are shown
                                MainMod.EndY = YCanvas2((InvD(ConnectingScanIndex) + (AdjHU * SLInv(ConnectingScanIndex)))) + (LineTRCS.StrokeThickness * 0.5)
                                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                LineTRCS.Data = Geometry.Parse(sData)
                                Canvas2.Children.Add(LineTRCS)
                            End If
                            ' *** end of major if loop for LT=3
                        Else ' no grade (only ex)
                            ' With no stub length, only the upstream line's section is drawn at
                            ' the face. It is centred RlcUp * cos(Ang) right of the junction and
                            ' is rise * sin²(Ang) wide; arches go to DrawArchSection.
                            If LType(ConnectingScanIndex) <> 3 Then
                                Span = PSpan(ConnectingScanIndex) 'set Span to have no zero values
                                If Span = 0 Then Span = PRpls
                                If Span > 2 * RlcUp Then Span = 2 * RlcUp
                                CurrentX = XCanvas2(XCord(1) + (RlcUp * Math.Cos(Ang(ConnectingScanIndex) * Math.PI / 180)))
                                MainMod.EndX = XCanvas2((XCord(1) + (RlcUp * Math.Cos(Ang(ConnectingScanIndex) * Math.PI / 180)) + PRpls * Math.Pow(Math.Sin(Ang(ConnectingScanIndex) * Math.PI / 180), 2)))
                                CurrentY = YCanvas2(InvD(ConnectingScanIndex) + PRpls)
                                MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex))
                                If LType(ConnectingScanIndex) = 1 Then ' Rectangular Pipe
                                    Dim PulsRectF As New System.Windows.Shapes.Rectangle
                                    If Prof3DOn = True Then
                                        PulsRectF.Fill = Brushes.LightGray
                                        PulsRectF.Stroke = Brushes.Gray
                                        PulsRectF.StrokeThickness = 2
                                    Else
                                        PulsRectF.Stroke = LineColor
                                        PulsRectF.StrokeThickness = 2
                                    End If
                                    If Ang(ConnectingScanIndex) < 0 And ProfReversed = False Or Ang(ConnectingScanIndex) > 0 And ProfReversed = True Then
                                        PulsRectF.Fill = Nothing
                                        PulsRectF.StrokeDashArray = LineDashArray
                                        PulsRectF.StrokeThickness = 1
                                    End If
                                    PulsRectF.Height = MainMod.EndY - CurrentY
                                    PulsRectF.Width = Math.Abs(MainMod.EndX - CurrentX)
                                    Canvas.SetLeft(PulsRectF, CurrentX - (PulsRectF.Width * 0.5))
                                    Canvas.SetTop(PulsRectF, CurrentY)
                                    Canvas2.Children.Add(PulsRectF)
                                    ' And for the pulse condition for the round pipe (check for the pulse chamber)
                                Else
                                    If LType(ConnectingScanIndex) = 4 Then
                                        'the arch types all use the draw arch section code routine
                                        'this also adds a small elbow for the pulse chamber
                                        DrawArchSection(ConnectingScanIndex, XCord(1), Span, PRpls, RlcUp, Ang(ConnectingScanIndex), False, "plus")
                                    Else
                                        Dim PulsELF As New System.Windows.Shapes.Ellipse
                                        If Prof3DOn = True Then
                                            PulsELF.Fill = Brushes.LightGray
                                            PulsELF.Stroke = Brushes.Gray
                                            PulsELF.StrokeThickness = 2
                                        Else
                                            PulsELF.Stroke = LineColor
                                            PulsELF.StrokeThickness = 2
                                        End If
                                        If Ang(ConnectingScanIndex) < 0 And ProfReversed = False Or Ang(ConnectingScanIndex) > 0 And ProfReversed = True Then
                                            PulsELF.Fill = Nothing
                                            PulsELF.StrokeDashArray = LineDashArray
                                            PulsELF.StrokeThickness = 1
                                        End If
                                        PulsELF.Height = MainMod.EndY - CurrentY
                                        PulsELF.Width = Math.Abs(MainMod.EndX - CurrentX)
                                        Canvas.SetLeft(PulsELF, CurrentX - (PulsELF.Width * 0.5))
                                        Canvas.SetTop(PulsELF, CurrentY)
                                        Canvas2.Children.Add(PulsELF)
                                    End If 'for LType(ConnectingScanIndex)=4

                                End If
                            End If
                        End If

                        If ResultsAreCurrent = True Then
                            If QCh(ConnectingScanIndex) > 0 Then
                                If ProfHGLOn = True Then

                                    'Draw the other HGL line as two polylines with a point at the junctions.   Use HgD(ConnectingScanIndex)
                                    Dim PolyLineUp As New System.Windows.Shapes.Path
                                    sData = ""
                                    PolyLineUp.Stroke = Brushes.DodgerBlue
                                    PolyLineUp.StrokeThickness = 3
                                    ' The upstream HGL starts at half the upstream room. Its start
                                    ' height is the selected line's junction grade HgJa, or the
                                    ' upstream line's HgDn when the selected line is a channel. It
                                    ' then curves to the upstream line's HgDn.
                                    CurrentX = XCanvas2((XCord(1) + RlcUp * 0.5))
                                    If LType(SelSet(1)) = 3 Then
                                        CurrentY = YCanvas2(HgDn(ConnectingScanIndex))
                                    Else
                                        CurrentY = YCanvas2(HgJa(SelSet(1))) 'v32 - change added tp connect to plupse chains from inlet
                                    End If
                                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                    ' An upstream channel curves over DepD when the selected
                                    ' line's DepU is below its rise or it is a weir; otherwise it
                                    ' runs straight across the full RlcUp. Upstream channels are
                                    ' then closed to the invert and filled.
                                    If LType(ConnectingScanIndex) = 3 Then
                                        If DepU(SelSet(1)) < PRise(SelSet(1)) Or Inltype(SelSet(1)) = 7 Then
                                            ChLIY = CSng(CurrentY)
                                            ChLIX = XCanvas2((XCord(1) + (DepD(ConnectingScanIndex) * 0.5)))
                                            ChLCY = YCanvas2(HgDn(ConnectingScanIndex))
                                            ChLCX = ChLIX
                                            MainMod.EndX = XCanvas2((XCord(1) + (DepD(ConnectingScanIndex)))) 'up of pipe in street
                                            MainMod.EndY = YCanvas2(HgDn(ConnectingScanIndex))
                                            sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                        Else
                                            MainMod.EndX = XCanvas2((XCord(1) + RlcUp))  'leaves it at a full RlcUp
                                            MainMod.EndY = YCanvas2(HgDn(ConnectingScanIndex))
                                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                        End If
                                    Else
                                        ChLIY = CSng(CurrentY)
                                        If Inltype(SelSet(1)) = 8 Then
                                            ChLIX = XCanvas2((XCord(1) + (0.25 * PRpls)))
                                        Else
                                            ChLIX = XCanvas2((XCord(1) + (0.75 * RlcUp)))
                                        End If
                                        ChLCY = YCanvas2(HgDn(ConnectingScanIndex))
                                        MainMod.EndY = ChLCY
                                        ChLCX = ChLIX
                                        If Inltype(SelSet(1)) = 8 Then  'adjusted 2/2013 - to show the Jump location 
                                            MainMod.EndX = XCanvas2((XCord(1) + (0.5 * PRpls)))
                                        Else
                                            MainMod.EndX = XCanvas2((XCord(1) + (RlcUp)))
                                        End If
                                        sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                    End If
                                    ' The line then climbs the upstream grade over AdjHU and ends
                                    ' half a stroke short, so it stays inside the stub.
                                    MainMod.EndY = YCanvas2(HgDn(ConnectingScanIndex) + ((HgUp(ConnectingScanIndex) - HgDn(ConnectingScanIndex)) / ReachLengths(ConnectingScanIndex) * AdjHU))
                                    MainMod.EndX = XCanvas2((XCord(1) + RlcUp + AdjHU))
                                    'drop it in the pipe for 2 
                                    MainMod.EndX = MainMod.EndX - PolyLineUp.StrokeThickness * 0.5
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                    If LType(ConnectingScanIndex) = 3 Then
                                        PolyLineUp.Opacity = 0.7
                                        PolyLineUp.Fill = Brushes.DodgerBlue
                                        MainMod.EndX = XCanvas2(XCord(1) + RlcUp + AdjHU) - PolyLineUp.StrokeThickness * 0.5
                                        MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex) + (AdjHU * SLInv(ConnectingScanIndex))) - PolyLineUp.StrokeThickness * 0.5
                                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                        MainMod.EndX = XCanvas2(XCord(1) + RlcUp) + PolyLineUp.StrokeThickness * 0.5
                                        MainMod.EndY = YCanvas2(InvD(ConnectingScanIndex)) - (PolyLineUp.StrokeThickness * 0.5)
                                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                        MainMod.EndY = CurrentY
                                        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                    End If

                                    PolyLineUp.Data = Geometry.Parse(sData)
                                    Canvas2.Children.Add(PolyLineUp)

                                    'Add the Upstream HGLine Jumpj (Instantiate a NULL Shape) for weirs
                                    If Inltype(ConnectingScanIndex) = 7 And WeirOvertop(ConnectingScanIndex) >= 1 And WeirElev(ConnectingScanIndex) > 0 Then 'This code adds the Jump j on top of the weir for the upstream line
                                        ' Overtopping at an upstream weir that has a crest
                                        ' elevation. DHead2 is its junction grade above the crest,
                                        ' and Grade2 is the ground slope per unit length. The
                                        ' shape starts Grade2 * reach below the crest at the face,
                                        ' rises with that slope over the stub, and is DHead2
                                        ' thick.
                                        Dim DHead2 As Single = (HgJa(ConnectingScanIndex) - WeirElev(ConnectingScanIndex))
                                        Dim Grade2 As Single = (HvU2 - HvD2) / (ReachLengths(ConnectingScanIndex))
                                        If DHead2 > 0 Then
                                            Dim PolyLineOvr As New System.Windows.Shapes.Path
                                            PolyLineOvr.ToolTip = "Overtopping flow"
                                            PolyLineOvr.Fill = Brushes.DodgerBlue
                                            PolyLineOvr.Opacity = 0.7
                                            CurrentX = XCanvas2(XCord(1) + (RlcUp))
                                            CurrentY = YCanvas2(WeirElev(ConnectingScanIndex) - (Grade2 * ReachLengths(ConnectingScanIndex))) + PolyLineOvr.StrokeThickness * 0.5
                                            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                            MainMod.EndX = XCanvas2(XCord(1) + (RlcUp) + AdjHU)
                                            MainMod.EndY = YCanvas2(WeirElev(ConnectingScanIndex) - (Grade2 * (ReachLengths(ConnectingScanIndex) - AdjHU)))
                                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                            MainMod.EndY = YCanvas2(WeirElev(ConnectingScanIndex) - (Grade2 * (ReachLengths(ConnectingScanIndex) - AdjHU)) + DHead2) 'added vertically here
                                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                            MainMod.EndX = CurrentX
                                            MainMod.EndY = YCanvas2(WeirElev(ConnectingScanIndex) - (Grade2 * ReachLengths(ConnectingScanIndex)) + DHead2) + PolyLineOvr.StrokeThickness * 0.5
                                            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                                            sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

                                            PolyLineOvr.Data = Geometry.Parse(sData)
                                            Canvas2.Children.Add(PolyLineOvr)
                                        End If
                                    End If
                                End If
                                If ProfEGLOn = True Then

                                    'Draw the other EGL line as two polylines with a point at the junctions.
                                    Dim PolyLineUpEGL As New System.Windows.Shapes.Path
                                    sData = ""
                                    PolyLineUpEGL.Stroke = Brushes.Black 'Changed in rev30.00 and added dashes so egl and hg line is separate from sanitary line
                                    PolyLineUpEGL.StrokeThickness = 1
                                    PolyLineUpEGL.StrokeDashArray = LineDashArray
                                    ' Upstream EGL: from the selected line's EgJa (or the upstream
                                    ' line's EgD when the selected line is a channel), it curves
                                    ' to EgD at RlcUp (half a rise for type 8) and then runs
                                    ' straight up the energy grade over AdjHU.
                                    CurrentX = XCanvas2((XCord(1) + (RlcUp * 0.5)))
                                    If LType(SelSet(1)) = 3 Then
                                        CurrentY = YCanvas2(EgD(ConnectingScanIndex))
                                    Else
                                        CurrentY = YCanvas2(EgJa(SelSet(1)))
                                    End If
                                    sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                                    If Inltype(SelSet(1)) = 8 Then
                                        ChLIX = XCanvas2((XCord(1) + (0.25 * PRpls)))
                                        ChLCX = ChLIX
                                        MainMod.EndX = XCanvas2((XCord(1) + (0.5 * PRpls)))
                                    Else
                                        ChLIX = XCanvas2((XCord(1) + (RlcUp * 0.75)))
                                        ChLCX = ChLIX
                                        MainMod.EndX = XCanvas2((XCord(1) + (RlcUp)))
                                    End If

                                    ChLIY = CSng(CurrentY)
                                    ChLCY = YCanvas2(EgD(ConnectingScanIndex))
                                    MainMod.EndY = ChLCY

                                    sData = sData & " C " & Convert.ToString(ChLIX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLIY, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCX, CultureInfo.InvariantCulture) & "," & Convert.ToString(ChLCY, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                    MainMod.EndY = YCanvas2(EgD(ConnectingScanIndex) + ((EgU(ConnectingScanIndex) - EgD(ConnectingScanIndex)) / ReachLengths(ConnectingScanIndex) * AdjHU))
                                    MainMod.EndX = XCanvas2((XCord(1) + RlcUp + AdjHU))
                                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)

                                    PolyLineUpEGL.Data = Geometry.Parse(sData)
                                    Canvas2.Children.Add(PolyLineUpEGL)
                                End If
                            End If
                        End If
                    End If
                Next ConnectingScanIndex
                Dim PulsLn As Integer
                For PulsLn = 1 To LastLineNo  'This code draws the up stream line for a pulse chamber if there is a NLine > 1
                    ' Lines that share the selected line's downstream line get a section near
                    ' zero. AngDif, the selected angle minus the sibling's, places the section
                    ' RlcDn * cos(AngDif) right of zero with width rise * sin²(AngDif). Example:
                    ' AngDif 90 gives a full-rise section centred on zero.
                    If DnsLn(PulsLn) = DnsLn(SelSet(1)) And PulsLn <> SelSet(1) And DnsLn(PulsLn) <> 0 Then
                        Dim LineTRCS As New System.Windows.Shapes.Path 'Vert size per incet line polyline
                        LineTRCS.StrokeDashArray = Nothing
                        If PRise(PulsLn) = 0 Then
                            PRpls = MnPS / InchesPerFt
                            If Prof3DOn = False Then LineTRCS.StrokeDashArray = LineDashArray
                        Else
                            PRpls = PRise(PulsLn)
                        End If

                        Select Case Inltype(DnsLn(SelSet(1)))
                            Case 7, 8
                                RlcDn = 0
                            Case Else
                                RlcDn = DStrLen * 0.5
                                If PSpan(DnsLn(SelSet(1))) >= DStrLen Then RlcDn = DStrLen * 0.75
                        End Select

                        SelLine = SelSet(1)
                        ' A sibling with no rise uses the MnPS fallback and is dashed in flat
                        ' mode.
                        Dim AngDif As Double = Ang(SelLine) - Ang(PulsLn)
                        Dim PulSpace As Single = PSpan(PulsLn)
                        If PulSpace = 0 Then PulSpace = PRpls
                        If PulSpace > 2 * RlcDn Then PulSpace = 2 * RlcDn
                        'adjust the pipe location so it extends from the selected line to the extension of the line
                        CurrentX = XCanvas2((0 + (RlcDn * Math.Cos(AngDif * Math.PI / 180))))
                        MainMod.EndX = XCanvas2((0 + (RlcDn * Math.Cos(AngDif * Math.PI / 180)) + PRpls * Math.Pow(Math.Sin(AngDif * Math.PI / 180), 2)))
                        CurrentY = YCanvas2(InvD(PulsLn) + PRpls)
                        MainMod.EndY = YCanvas2(InvD(PulsLn))

                        If LType(PulsLn) = 1 Then ' Rectangular Pipe
                            Dim PulsRectF As New System.Windows.Shapes.Rectangle
                            If Prof3DOn = True Then
                                PulsRectF.Fill = Brushes.LightGray
                                PulsRectF.Stroke = Brushes.Gray
                                PulsRectF.StrokeThickness = 2
                            Else
                                PulsRectF.Stroke = LineColor
                                PulsRectF.StrokeThickness = 2
                            End If
                            ' A rectangle is drawn dashed and unfilled when the sibling's absolute
                            ' angle is below the selected line's angle.
                            If Math.Abs(Ang(PulsLn)) < Ang(SelLine) Then
                                PulsRectF.Fill = Nothing
                                PulsRectF.StrokeDashArray = LineDashArray
                                PulsRectF.StrokeThickness = 1

                            End If
                            PulsRectF.Height = MainMod.EndY - CurrentY
                            PulsRectF.Width = Math.Abs(MainMod.EndX - CurrentX)
                            Canvas.SetLeft(PulsRectF, CurrentX - (PulsRectF.Width * 0.5))
                            Canvas.SetTop(PulsRectF, CurrentY)
                            Canvas2.Children.Add(PulsRectF)
                        Else
                            If LType(PulsLn) <> 3 Then
                                If LType(PulsLn) = 4 Then 'arch
                                    DrawArchSection(PulsLn, 0, PulSpace, PRpls, RlcDn, AngDif, True, "plus")
                                Else 'circular cases
                                    Dim PulsELF As New System.Windows.Shapes.Ellipse
                                    If Prof3DOn = True Then
                                        PulsELF.Fill = Brushes.LightGray
                                        PulsELF.Stroke = Brushes.Gray
                                        PulsELF.StrokeThickness = 2
                                    Else
                                        PulsELF.Stroke = LineColor
                                        PulsELF.StrokeThickness = 2
                                    End If
                                    ' An ellipse is drawn dashed and unfilled when AngDif is
                                    ' positive, or negative with ProfReversed.
                                    If AngDif > 0 And ProfReversed = False Or AngDif < 0 And ProfReversed = True Then
                                        PulsELF.Fill = Nothing
                                        PulsELF.StrokeDashArray = LineDashArray
                                        PulsELF.StrokeThickness = 1
                                    End If
                                    PulsELF.Height = MainMod.EndY - CurrentY
                                    PulsELF.Width = Math.Abs(MainMod.EndX - CurrentX)
                                    Canvas.SetLeft(PulsELF, CurrentX - (PulsELF.Width * 0.5))
                                    Canvas.SetTop(PulsELF, CurrentY)
                                    Canvas2.Children.Add(PulsELF)
                                End If
                            End If
                        End If
                    End If
                Next PulsLn
            End If
        Next CursorX

        'end of draw US line
        ' Add legend 
        If NLines = 1 Then
            'add line name to the bottom of the profile
            legend = New System.Windows.Controls.Label
            ' Single-line title: the line number plus LId when present, in 20-point bold gray,
            ' centred 1.5 label heights above the axis top.
            legend.Content = "Line " & Format(SelSet(1), "##0")
            If LId(SelSet(1)) <> "" Then legend.Content = legend.Content & " - " & LId(SelSet(1))
            legend.Foreground = System.Windows.Media.Brushes.DimGray
            legend.FontFamily = New FontFamily("Arial Bold")
            legend.FontSize = 20
            legend.Measure(New System.Windows.Size(Double.PositiveInfinity, _
                            Double.PositiveInfinity))
            ExtentSize = legend.DesiredSize
            CurrentX = XCanvas2(BeginX + (XTicks * Scx * 0.5))
            CurrentY = YCanvas2(EndY)

            Canvas.SetLeft(legend, CurrentX - (0.5 * ExtentSize.Width))
            Canvas.SetTop(legend, CurrentY - (1.5 * ExtentSize.Height))
            Canvas2.Children.Add(legend)
        End If

        ' add the leaend
        Dim XAdj As Integer = 0
        ' The legend row is anchored at the axis start, or at its end when ProfReversed. It sits
        ' 2.5 label heights below BeginY.
        Dim Loc As Integer = BeginX
        If ProfReversed = True Then Loc = BeginX + (XTicks * Scx)
        legend = New System.Windows.Controls.Label
        'Add a X, Y Cord for TIN
        If SurfaceONEx = True Then
            ' Existing surface entry, a dashed TINColorEx sample, placed first when that surface
            ' is on.
            legend.Content = "TIN Surface Exist"
            legend.Foreground = System.Windows.Media.Brushes.Black
            legend.FontFamily = New FontFamily("Arial")
            legend.FontSize = DefaultFontSize
            legend.Measure(New System.Windows.Size(Double.PositiveInfinity, _
                                    Double.PositiveInfinity))
            ExtentSize = legend.DesiredSize
            CurrentX = XCanvas2(Loc)
            CurrentY = YCanvas2(BeginY) + (2.5 * ExtentSize.Height)  'set up to 2.5 if there are HGl, EGL, Street and channel
            MainMod.EndX = XCanvas2(Loc) + 50 'official part of the Profile 
            MainMod.EndY = CurrentY
            Canvas.SetLeft(legend, MainMod.EndX + 10)
            Canvas.SetTop(legend, CurrentY - (0.5 * (ExtentSize.Height)))
            Canvas2.Children.Add(legend)
            ' Each entry is a 50-pixel sample line, a 10-pixel gap and its label. XAdj then
            ' advances by 50 + 10 + label width + 20, so the next entry starts after this one.
            XAdj = XAdj + 50 + 10 + (1 * (ExtentSize.Width) + 20) 'Used to shift list of choices over
            Dim PolyLine3 As New System.Windows.Shapes.Path 'HGL line polyline
            sData = ""
            PolyLine3.Stroke = TINColorEx
            PolyLine3.StrokeThickness = 2
            PolyLine3.StrokeDashArray = LineDashArray
            sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
            PolyLine3.Data = Geometry.Parse(sData)
            Canvas2.Children.Add(PolyLine3)
        End If
        legend = New System.Windows.Controls.Label
        ' Ground entry text: the proposed surface when loaded, channel bottom for a lone channel,
        ' and ground surface otherwise.
        If SurfaceON = True Then
            legend.Content = "TIN Surface Proposed"
        Else
            If NLines = 1 And LType(SelSet(1)) = 3 Then
                legend.Content = "Channel Bottom"
            Else
                legend.Content = "Grnd Surface"
            End If
        End If
        legend.Foreground = System.Windows.Media.Brushes.Black
        legend.FontFamily = New FontFamily("Arial")
        legend.FontSize = DefaultFontSize
        legend.Measure(New System.Windows.Size(Double.PositiveInfinity, _
                                Double.PositiveInfinity))
        ExtentSize = legend.DesiredSize
        CurrentX = XCanvas2(Loc) + XAdj
        CurrentY = YCanvas2(BeginY) + (2.5 * ExtentSize.Height)  'set up to 2.5 if there are HGl, EGL, Street and channel
        MainMod.EndX = XCanvas2(Loc) + 50 + XAdj 'official part of the Profile 
        MainMod.EndY = CurrentY
        Canvas.SetLeft(legend, MainMod.EndX + 10)
        Canvas.SetTop(legend, CurrentY - (0.5 * (ExtentSize.Height)))
        Canvas2.Children.Add(legend)
        XAdj = XAdj + 50 + 10 + (1 * (ExtentSize.Width) + 20) 'Used to shift list of choices over

        Dim GrndLegendLine As New System.Windows.Shapes.Path 'ground line legend polyline
        sData = ""
        ' The sample follows the ground styling: goldenrod with ground display, yellow-green for a
        ' lone channel without it, and dark green otherwise.
        If ProfGrndOn = True Then
            GrndLegendLine.Stroke = Brushes.DarkGoldenrod    'detailed and open profiles
            GrndLegendLine.StrokeThickness = 5
            GrndLegendLine.Opacity = 0.7
        Else
            If NLines = 1 And LType(SelSet(1)) = 3 Then
                GrndLegendLine.Stroke = Brushes.YellowGreen        'regular profile
                GrndLegendLine.StrokeThickness = 5
                GrndLegendLine.Opacity = 0.7
            Else
                GrndLegendLine.Stroke = Brushes.DarkGreen        'regular profile
                GrndLegendLine.StrokeThickness = 4
                GrndLegendLine.Opacity = 0.7
            End If
        End If
        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
        GrndLegendLine.Data = Geometry.Parse(sData)
        Canvas2.Children.Add(GrndLegendLine)

        ' Draw the Channel Bottom if it exists
        If SurfaceON = True Then
            ' One channel design depth entry is added when a proposed surface is shown and any
            ' selected line is a channel; Exit For keeps it to one.
            For CursorX = 1 To NLines
                If LType(SelSet(CursorX)) = 3 Then
                    legend = New System.Windows.Controls.Label
                    legend.Content = "Channel Design Depth"
                    legend.Foreground = System.Windows.Media.Brushes.Black
                    legend.FontFamily = New FontFamily("Arial")
                    legend.FontSize = DefaultFontSize
                    legend.Measure(New System.Windows.Size(Double.PositiveInfinity, _
                                            Double.PositiveInfinity))
                    ExtentSize = legend.DesiredSize
                    CurrentX = XCanvas2(Loc) + XAdj
                    CurrentY = YCanvas2(BeginY) + (2.5 * ExtentSize.Height)  'set up to 2.5 if there are HGl, EGL, Street and channel
                    MainMod.EndX = XCanvas2(Loc) + 50 + XAdj 'official part of the Profile
                    MainMod.EndY = CurrentY

                    Canvas.SetLeft(legend, MainMod.EndX + 10)
                    Canvas.SetTop(legend, CurrentY - (0.5 * (ExtentSize.Height)))
                    Canvas2.Children.Add(legend)
                    Dim PolyLine31 As New System.Windows.Shapes.Path 'HGL line polyline
                    sData = ""
                    PolyLine31.Stroke = Brushes.DarkGreen
                    PolyLine31.StrokeThickness = 1
                    PolyLine31.StrokeDashArray = LineDashArray
                    sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                    sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                    PolyLine31.Data = Geometry.Parse(sData)
                    Canvas2.Children.Add(PolyLine31)
                    XAdj = XAdj + 50 + 10 + (1 * (ExtentSize.Width) + 20) 'Used to shift list of choices over
                    Exit For
                End If
            Next
        End If

        If ResultsAreCurrent = True Then
            ' HGL and EGL entries appear only with current results and the matching display flag,
            ' so the legend lists only what was drawn.
            If ProfHGLOn = True Then
                legend = New System.Windows.Controls.Label
                legend.Content = "HGL"
                If Val(RtnP > 0) Then
                    legend.Content = legend.Content & " - " & RtnP.ToString & "-yr"
                End If
                legend.Foreground = System.Windows.Media.Brushes.Black
                legend.FontFamily = New FontFamily("Arial")
                legend.FontSize = DefaultFontSize
                legend.Measure(New System.Windows.Size(Double.PositiveInfinity, _
                                        Double.PositiveInfinity))
                ExtentSize = legend.DesiredSize
                CurrentX = XCanvas2(Loc) + XAdj
                CurrentY = YCanvas2(BeginY) + (2.5 * ExtentSize.Height)  'set up to 2.5 if there are HGl, EGL, Street and channel
                MainMod.EndX = XCanvas2(Loc) + 50 + XAdj
                MainMod.EndY = CurrentY
                Canvas.SetLeft(legend, MainMod.EndX + 10)
                Canvas.SetTop(legend, CurrentY - (0.5 * ExtentSize.Height))
                Canvas2.Children.Add(legend)
                Dim PolyLine3 As New System.Windows.Shapes.Path 'HGL line polyline
                sData = ""
                PolyLine3.Stroke = Brushes.DodgerBlue
                PolyLine3.StrokeThickness = 2
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                PolyLine3.Data = Geometry.Parse(sData)
                Canvas2.Children.Add(PolyLine3)
                XAdj = XAdj + 50 + 10 + (1 * (ExtentSize.Width) + 20) 'Used to shift list of choices over
            End If

            If ProfEGLOn = True Then
                legend = New System.Windows.Controls.Label
                legend.Content = "EGL"
                legend.Foreground = System.Windows.Media.Brushes.Black
                legend.FontFamily = New FontFamily("Arial")
                legend.FontSize = DefaultFontSize
                legend.Measure(New System.Windows.Size(Double.PositiveInfinity, _
                                        Double.PositiveInfinity))
                ExtentSize = legend.DesiredSize
                CurrentX = XCanvas2(Loc) + XAdj
                CurrentY = YCanvas2(BeginY) + (2.5 * ExtentSize.Height)  'set up to 2.5 if there are HGl, EGL, Street and channel
                MainMod.EndX = XCanvas2(Loc) + 50 + XAdj
                MainMod.EndY = CurrentY
                Canvas.SetLeft(legend, MainMod.EndX + 10)
                Canvas.SetTop(legend, CurrentY - (0.5 * ExtentSize.Height))
                Canvas2.Children.Add(legend)
                Dim PolyLineEGL As New System.Windows.Shapes.Path 'EGL line polyline
                sData = ""
                PolyLineEGL.Stroke = Brushes.Black
                PolyLineEGL.StrokeThickness = 1 '2 changed in rev. 30.00
                PolyLineEGL.StrokeDashArray = LineDashArray
                sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(MainMod.EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(MainMod.EndY, CultureInfo.InvariantCulture)
                PolyLineEGL.Data = Geometry.Parse(sData)
                Canvas2.Children.Add(PolyLineEGL)
                XAdj = XAdj + 50 + 10 + (1 * (ExtentSize.Width) + 20) 'Used to shift list of choices over
            End If
        End If 'end of add hgl and egl on profile if it is activated

        'now add a solid line crossing if one is selected
        If Crossing.Exist = True Then
            For CursorX = 1 To NLines
                ' The first selected line with a crossing conflict adds one crossing entry. With
                ' one line, the Crossing record left by the drawing loop is reused; with several,
                ' CrossConflict is rerun for each line in turn.
                If NLines > 1 Then CrossConflict(SelSet(CursorX))
                If Crossing.Exist = True Then
                    If Crossing.ConflictX <> 0 And Crossing.ConflictY <> 0 And Crossing.ConflictZ <> 0 Then
                        Select Case Crossing.Shape
                            Case 0 'circular
                                Dim CrossShape As New Shapes.Ellipse
                                CrossShape.Fill = Brushes.WhiteSmoke
                                CrossShape.Stroke = LineColor
                                CrossShape.StrokeThickness = 2
                                ' The legend sample has a fixed 18 by 36 pixel size whatever the
                                ' crossing's real dimensions, and sits a fixed 32 pixels below the
                                ' axis.
                                CrossShape.Height = 36
                                CrossShape.Width = 18
                                CurrentX = XCanvas2(Loc) + XAdj
                                CurrentY = YCanvas2(BeginY) + 32
                                MainMod.EndX = XCanvas2(Loc) + 50 + XAdj
                                MainMod.EndY = CurrentY
                                Canvas.SetLeft(CrossShape, CurrentX + (CrossShape.Width * 0.5))
                                Canvas.SetTop(CrossShape, MainMod.EndY)
                                Canvas2.Children.Add(CrossShape)
                            Case 1 'rectangular
                                Dim CrossShape As New Shapes.Rectangle
                                CrossShape.Fill = Brushes.WhiteSmoke
                                CrossShape.Stroke = LineColor
                                CrossShape.StrokeThickness = 2
                                CrossShape.RadiusX = 4
                                CrossShape.RadiusY = CrossShape.RadiusX
                                CrossShape.Height = 36
                                CrossShape.Width = 18
                                CurrentX = XCanvas2(Loc) + XAdj
                                CurrentY = YCanvas2(BeginY) + 32
                                MainMod.EndX = XCanvas2(Loc) + 50 + XAdj
                                MainMod.EndY = CurrentY
                                Canvas.SetLeft(CrossShape, CurrentX + (CrossShape.Width * 0.5))
                                Canvas.SetTop(CrossShape, MainMod.EndY)
                                Canvas2.Children.Add(CrossShape)
                        End Select

                        legend = New System.Windows.Controls.Label
                        legend.Content = "Crossing"
                        If Crossing.Id <> "" Then legend.Content = Crossing.Id
                        legend.Foreground = System.Windows.Media.Brushes.Black
                        legend.FontFamily = New FontFamily("Arial")
                        legend.FontSize = DefaultFontSize
                        legend.Measure(New System.Windows.Size(Double.PositiveInfinity, _
                                                Double.PositiveInfinity))
                        ExtentSize = legend.DesiredSize
                        CurrentX = XCanvas2(Loc) + XAdj
                        CurrentY = YCanvas2(BeginY) + (2.5 * ExtentSize.Height)  'set up to 2.5 if there are HGl, EGL, Street and channel
                        MainMod.EndX = XCanvas2(Loc) + XAdj       'official part of the Profile
                        MainMod.EndY = CurrentY
                        Canvas.SetLeft(legend, MainMod.EndX + 35)
                        Canvas.SetTop(legend, CurrentY - (0.5 * (ExtentSize.Height)))
                        Canvas2.Children.Add(legend)
                        ' The crossing label is placed 35 pixels after the sample, and the row
                        ' then advances by a fixed 110 pixels.
                        XAdj = XAdj + 110 'Used to shift list of choices over
                        Exit For
                    End If
                End If
            Next CursorX
        End If
        ' The line label shows LineNo, which the fallback selection at the top may have set to 1.
        LabelILineNo.Content = "Line " & Format(LineNo, "##0")

    End Sub

End Class
