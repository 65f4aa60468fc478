' Writes a DXF drawing of the vertical profile for the selected run of storm lines, using only
' LINE, SOLID, TEXT and ELLIPSE entities in one ENTITIES section. SaveDXFProf derives the drawing
' geometry from scale and origin state held on the window (Scx, Scy, BeginX, BeginY, XTicks,
' YTicks), then draws the border and the labeled grid. It then walks SelSet from the first line's
' downstream structure onward, emitting each pipe, structure, crossing, hydraulic grade line,
' ground line, pipe label and leader. Every station maps to X as XCord plus ProfY2 minus BeginX,
' and every elevation maps to Y as (elevation minus BeginY) times EMult plus ProfY1. The display
' toggles and ResultsAreCurrent decide which of these parts appear.
Imports C1.WPF.FlexGrid
Imports System.Windows

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' SelSet(1..NLines) must hold the selected line indices, and XCord(0..NLines) their stations.
    ''' XCord(0) is the downstream structure of SelSet(1), and XCord(k) is the upstream end of
    ''' SelSet(k); LeaderLabX uses the same indexing. Any exception while writing is caught here and
    ''' only its message is shown, so the caller gets no error back.
    ''' </summary>
    Public Sub SaveDXFProf()

        ' File number from FreeFile that every PrintLine call and both FileClose calls refer to.
        Dim OutputFile As Integer

        ' Never reassigned, so in the metric branch of the pipe label the test metric = SLFlag is
        ' true whenever GoMetric is true, and the metric label text is always built.
        Dim SLFlag As Boolean = True

        Dim D As Single
        Dim E As Single
        Dim EMult As Single
        Dim W As Integer
        Dim ProfY1 As Integer
        Dim ProfY2 As Integer
        Dim ProfXmax As Integer
        Dim ProfTks As Integer
        Dim R As Single
        Dim ProfBegX As Single
        Dim ProfBegY As Integer
        Dim ProfBegY2 As Integer
        Dim ProfY3 As Integer
        Dim TextStr As String = ""
        Dim TextSize As Single
        Dim TextAngle As Single
        Dim RVal As Single
        Dim TextRot As Single
        Dim LenStruct As Single
        ' Multiplier on E for the grid text height (12 * E) and, doubled, for the first leader's
        ' upward jog (24 * E); with E = 0.5 these are 6 and 12 drawing units.
        Dim TextBack As Single = 12
        Dim TextJog As Single = 0
        Dim PBoxWidth As Single

        ' BeginX expressed in hundreds of station units, used only for the grid tick labels:
        ' BeginX = 1250 gives ProfBegX = 12.5, so the first tick reads 12+50.
        ProfBegX = BeginX * 0.01
        ' Added to every plotted station so that station BeginX lands on ProfY2, the left edge of
        ' the grid: X = XCord + ProfY2 - BeginX. Because the variable is an Integer, a fractional
        ' BeginX would be rounded on assignment.
        ProfBegY2 = BeginX * -1 'Modified line to make first move in columns of 0
        ' E is the horizontal scale divided by 100, and the margins come from it. With Scx = 50, E
        ' = 0.5 and ProfY1 = 50 (the bottom and top margin). ProfY2 = E * 125 = 62.5, which the
        ' Integer assignment rounds to 62 (the left and right margin).
        E = Scx * 0.01
        ProfY2 = E * 125
        ProfY1 = E * 100
        ProfTks = XTicks
        ' Grid width in drawing units: XTicks columns, each 100 * E wide. With XTicks = 10 and E =
        ' 0.5 it is 500, so the border at ProfXmax + 2 * ProfY2 is 624 wide.
        ProfXmax = ProfTks * E * 100
        ' EMult is the vertical exaggeration. One vertical tick of R elevation units is drawn R *
        ' EMult = Scx tall, the same as one horizontal tick of 100 * E, so the grid cells are
        ' square. With Scx = 50 and Scy = 5, EMult = 10 and each tick spans 5 elevation units.
        EMult = Scx / Scy
        R = Scy
        ProfBegY = BeginY
        W = YTicks
        ' Border height: the plotted grid of W rows (W * R * EMult) plus a ProfY1 margin below and
        ' above. With W = 8, R = 5, EMult = 10 and ProfY1 = 50, this is 50 + 400 + 50 = 500.
        ProfY3 = ProfY1 + (W * R * EMult) + ProfY1

        ' Fixed multipliers of 1. TextSize scales only the grid label height set just before the
        ' grid. TextAngle scales every 7 * E label height and the first leader's jog.
        TextSize = 1
        TextAngle = 1

        D = 7 * E
        D = D * TextAngle

        ' Depth of the filled base under each structure, in elevation units before EMult is
        ' applied: 0.17 when GoMetric, otherwise 0.5. With EMult = 10 the base shows as 1.7 or 5
        ' drawing units tall.
        If GoMetric Then
            PBoxWidth = 0.17
        Else
            PBoxWidth = 0.5
        End If

        Try

            ' FreeFile returns an unused file number; OpenMode.Output creates the file at
            ' DXFProfPath or truncates an existing one.
            OutputFile = FreeFile()

            FileOpen(OutputFile, DXFProfPath, OpenMode.Output)

            ' DXF is written as pairs of lines: a group code, then its value. Only an ENTITIES
            ' section is produced, with no HEADER or TABLES, and each entity below starts with
            ' group 0 followed by its type name.
            PrintLine(OutputFile, "  0")
            PrintLine(OutputFile, "SECTION")

            PrintLine(OutputFile, "  2")
            PrintLine(OutputFile, "ENTITIES")

            'project border
            PrintLine(OutputFile, "  0")
            ' Group 8 names the layer, 10/20 give the start X/Y, 11/21 the end X/Y, 6 the linetype
            ' and 62 the color index. The four border lines go up the left side from the origin to
            ' ProfY3, across the top, down the right side at ProfXmax + 2 * ProfY2, and back along
            ' the bottom.
            PrintLine(OutputFile, "LINE")
            PrintLine(OutputFile, "  8")
            PrintLine(OutputFile, "STORMBORDER")
            PrintLine(OutputFile, " 10")
            PrintLine(OutputFile, "0")
            PrintLine(OutputFile, " 20")
            PrintLine(OutputFile, "0")
            PrintLine(OutputFile, " 11")
            PrintLine(OutputFile, "0")
            PrintLine(OutputFile, " 21")
            PrintLine(OutputFile, ProfY3)
            PrintLine(OutputFile, "  6")
            PrintLine(OutputFile, "CONTINUOUS")
            PrintLine(OutputFile, " 62")
            PrintLine(OutputFile, "7")

            PrintLine(OutputFile, "  0")
            PrintLine(OutputFile, "LINE")
            PrintLine(OutputFile, "  8")
            PrintLine(OutputFile, "STORMBORDER")
            PrintLine(OutputFile, " 10")
            PrintLine(OutputFile, "0")
            PrintLine(OutputFile, " 20")
            PrintLine(OutputFile, ProfY3)
            PrintLine(OutputFile, " 11")
            PrintLine(OutputFile, ProfXmax + 2 * ProfY2)
            PrintLine(OutputFile, " 21")
            PrintLine(OutputFile, ProfY3)
            PrintLine(OutputFile, "  6")
            PrintLine(OutputFile, "CONTINUOUS")
            PrintLine(OutputFile, " 62")
            PrintLine(OutputFile, "7")

            PrintLine(OutputFile, "  0")
            PrintLine(OutputFile, "LINE")
            PrintLine(OutputFile, "  8")
            PrintLine(OutputFile, "STORMBORDER")
            PrintLine(OutputFile, " 10")
            PrintLine(OutputFile, ProfXmax + 2 * ProfY2)
            PrintLine(OutputFile, " 20")
            PrintLine(OutputFile, ProfY3)
            PrintLine(OutputFile, " 11")
            PrintLine(OutputFile, ProfXmax + 2 * ProfY2)
            PrintLine(OutputFile, " 21")
            PrintLine(OutputFile, "0")
            PrintLine(OutputFile, "  6")
            PrintLine(OutputFile, "CONTINUOUS")
            PrintLine(OutputFile, " 62")
            PrintLine(OutputFile, "7")

            PrintLine(OutputFile, "  0")
            PrintLine(OutputFile, "LINE")
            PrintLine(OutputFile, "  8")
            PrintLine(OutputFile, "STORMBORDER")
            PrintLine(OutputFile, " 10")
            PrintLine(OutputFile, ProfXmax + 2 * ProfY2)
            PrintLine(OutputFile, " 20")
            PrintLine(OutputFile, "0")
            PrintLine(OutputFile, " 11")
            PrintLine(OutputFile, "0")
            PrintLine(OutputFile, " 21")
            PrintLine(OutputFile, "0")
            PrintLine(OutputFile, "  6")
            PrintLine(OutputFile, "CONTINUOUS")
            PrintLine(OutputFile, " 62")
            PrintLine(OutputFile, "7")

            'end of project border

            D = TextBack * E

            ' Grid labels use a taller text than the 7 * E used elsewhere: D = 12 * E, which is 6
            ' drawing units at E = 0.5. D is reset to 7 * E after the grid.
            D = D * TextSize

            'Draw Grid if desired
            Dim ProfYStep As Single
            Dim ProfGridX As Single

            ' Intermediate horizontal lines split each of the W elevation bands into ProfYStep
            ' equal parts, drawn in color 9 from ProfY2 to the right edge of the grid.
            If ProfIntLinesOn Then
                'We need to draw intermediate lines up from the ProfY1 line.

                'If the step is more than 10, divide it by 2.
                ProfYStep = CInt(R * 2)
                ' The step count per band comes from R. R = 5 gives CInt(10) = 10, which is not
                ' above 10, but the next test turns it into 5 lines per band. R = 2 gives 4 lines.
                ' R = 10 gives 20, halved to 10, then set to 5. R of 0.25 or less rounds to 0, and
                ' the inner loop then draws nothing.
                If ProfYStep > 10 Then ProfYStep = ProfYStep / 2
                'But even then draw lines in steps of at least 5 feet.
                If ProfYStep >= 10 Then ProfYStep = 5

                ' Within band i the lines sit at i + k / ProfYStep for k = 1..ProfYStep, so the
                ' last one falls on the next major line. With R = 5, EMult = 10 and 5 steps, band
                ' 0 yields Y = 60, 70, 80, 90 and 100 above ProfY1 = 50.
                For ConnectingScanIndex = 0 To W - 1 Step 1
                    ProfGridX = ConnectingScanIndex
                    For ColumnIndex = 1 To ProfYStep Step 1
                        ProfGridX = ProfGridX + 1 / ProfYStep
                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMGRID")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, ProfY2)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ProfY1 + (ProfGridX * R * EMult))
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, ProfY2 + (ProfTks * 100 * E))
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, ProfY1 + (ProfGridX * R * EMult))
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "9")
                    Next ColumnIndex
                Next ConnectingScanIndex

            End If

            ' Ticks run from 0 to ProfTks inclusive, 100 * E apart. A vertical line is drawn at
            ' every tick only when ProfVertLinesOn; otherwise just the first and last are drawn,
            ' so the grid still has its side edges. The station label below is decided separately
            ' for each tick.
            For ConnectingScanIndex = 0 To ProfTks Step 1
                'Vertical gridlines
                If ProfVertLinesOn Or ConnectingScanIndex = 0 Or ConnectingScanIndex = ProfTks Then
                    PrintLine(OutputFile, "  0")
                    PrintLine(OutputFile, "LINE")
                    PrintLine(OutputFile, "  8")
                    PrintLine(OutputFile, "STORMGRID")
                    PrintLine(OutputFile, " 10")
                    PrintLine(OutputFile, ProfY2 + (ConnectingScanIndex * (100 * E)))
                    PrintLine(OutputFile, " 20")
                    PrintLine(OutputFile, ProfY1)
                    PrintLine(OutputFile, " 11")
                    PrintLine(OutputFile, ProfY2 + (ConnectingScanIndex * (100 * E)))
                    PrintLine(OutputFile, " 21")
                    ' Vertical lines span the full grid height, from ProfY1 up by W * R * EMult,
                    ' so they meet the bottom and top major horizontal lines.
                    PrintLine(OutputFile, ProfY1 + (W * R * EMult))
                    PrintLine(OutputFile, "  6")
                    PrintLine(OutputFile, "CONTINUOUS")
                    PrintLine(OutputFile, " 62")
                    PrintLine(OutputFile, "8")
                End If

                Dim SSta As Integer
                Dim Station1 As Single
                ' The station for tick i is i * E + ProfBegX hundreds, split into whole hundreds
                ' and a remainder in units. With E = 0.5 and ProfBegX = 12.5: tick 0 gives 12 and
                ' 50, tick 1 gives 13 and 0, and tick 2 gives 13 and 50. Both parts truncate
                ' toward zero, which matters for negative stations.
                SSta = Fix(ConnectingScanIndex * E + ProfBegX)
                Station1 = Fix(((ConnectingScanIndex * E) + ProfBegX - SSta) * 100)

                ' A negative remainder marks a tick before station zero. BeginX = -30 gives
                ' ProfBegX = -0.3; truncation yields 0 hundreds and a remainder of -30, so tick 0
                ' gets no label.
                If Station1 >= 0 Then 'For now, we aren't labeling the grid ticks before the start of the line.
                    ' The label reads as hundreds plus two-digit units, such as 12+50 or 13+00. It
                    ' is centered on the tick (group 72 = 1) two D below the grid, with height D
                    ' from group 40.
                    TextStr = Format(SSta, "0") + "+" + Format(Station1, "00")
                    PrintLine(OutputFile, "  0")
                    PrintLine(OutputFile, "TEXT")
                    PrintLine(OutputFile, "  8")
                    PrintLine(OutputFile, "STORMGRID")
                    PrintLine(OutputFile, " 10")
                    PrintLine(OutputFile, ProfY2 + (ConnectingScanIndex * (100 * E)))
                    PrintLine(OutputFile, " 11")
                    PrintLine(OutputFile, ProfY2 + (ConnectingScanIndex * (100 * E)))
                    PrintLine(OutputFile, " 20")
                    PrintLine(OutputFile, ProfY1 - (2 * D))
                    PrintLine(OutputFile, " 21")
                    PrintLine(OutputFile, ProfY1 - (2 * D))
                    PrintLine(OutputFile, " 40")
                    PrintLine(OutputFile, D)
                    PrintLine(OutputFile, "  1")
                    PrintLine(OutputFile, TextStr)
                    PrintLine(OutputFile, " 50")
                    PrintLine(OutputFile, "0")
                    PrintLine(OutputFile, " 72")
                    PrintLine(OutputFile, "1")
                End If
            Next ConnectingScanIndex

            ' One major line per row boundary, W + 1 in all, each extending D past the grid on
            ' both sides. Each line is labeled on both sides with its elevation i * R + BeginY;
            ' with BeginY = 100 and R = 5 the labels read 100, 105 and so on, formatted with
            ' UnitFormat.
            For ConnectingScanIndex = 0 To W Step 1
                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMGRID")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, ProfY2 - D)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ProfY1 + (ConnectingScanIndex * R * EMult))
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, ProfY2 + (ProfTks * 100 * E) + D)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ProfY1 + (ConnectingScanIndex * R * EMult))
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "8")

                TextStr = Format((ConnectingScanIndex * R) + BeginY, UnitFormat)
                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "TEXT")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMGRID")
                PrintLine(OutputFile, " 10")
                ' Both labels sit 2 * D outside the grid and 0.3 * D below the line, so the text
                ' straddles it. The left label is right-justified (group 72 = 2) so it ends at its
                ' point; the right label is left-justified (72 = 0).
                PrintLine(OutputFile, ProfY2 - (2 * D))
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ProfY1 + (ConnectingScanIndex * R * EMult) - (0.3 * D))
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, ProfY2 - (2 * D))
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ProfY1 + (ConnectingScanIndex * R * EMult) - (0.3 * D))
                PrintLine(OutputFile, " 40")
                PrintLine(OutputFile, D)
                PrintLine(OutputFile, "  1")
                PrintLine(OutputFile, TextStr)
                PrintLine(OutputFile, " 50")
                PrintLine(OutputFile, "0")
                PrintLine(OutputFile, " 72")
                PrintLine(OutputFile, "2")

                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "TEXT")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMGRID")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, ProfY2 + (ProfTks * 100 * E) + (2 * D))
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ProfY1 + (ConnectingScanIndex * R * EMult) - (0.3 * D))
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, ProfY2 + (ProfTks * 100 * E) + (2 * D))
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ProfY1 + (ConnectingScanIndex * R * EMult) - (0.3 * D))
                PrintLine(OutputFile, " 40")
                PrintLine(OutputFile, D)
                PrintLine(OutputFile, "  1")
                PrintLine(OutputFile, TextStr)
                PrintLine(OutputFile, " 50")
                PrintLine(OutputFile, "0")

                PrintLine(OutputFile, " 72")
                PrintLine(OutputFile, "0")

            Next ConnectingScanIndex

            ' Back to the standard 7 * E text height for the scale note and every later label;
            ' with E = 0.5, D = 3.5.
            D = 7 * E

            D = D * TextAngle

            ' The horizontal figure is 100 * E and the vertical figure is R, each matching one
            ' grid tick. With E = 0.5 and R = 5 the note joins SCALE: 1, UnitIn, = 50, UnitFeet,
            ' H, then 1, UnitIn, = 5, UnitFeet, V. It is placed 10 units right of the grid's left
            ' edge and 2 * D above its top.
            TextStr = "SCALE: 1" + UnitIn + " = " + Format(E * 100, "0") + " " _
             + UnitFeet + " H, 1" + UnitIn + " = " + Format(R, "0") + UnitFeet + " V"

            PrintLine(OutputFile, "  0")
            PrintLine(OutputFile, "TEXT")
            PrintLine(OutputFile, "  8")
            PrintLine(OutputFile, "STORMGRID")
            PrintLine(OutputFile, " 10")
            PrintLine(OutputFile, ProfY2 + 10)
            PrintLine(OutputFile, " 20")
            PrintLine(OutputFile, ProfY1 + (W * R * EMult) + (2 * D))
            PrintLine(OutputFile, " 40")
            PrintLine(OutputFile, D)
            PrintLine(OutputFile, "  1")
            PrintLine(OutputFile, TextStr)
            PrintLine(OutputFile, " 50")
            PrintLine(OutputFile, "0")

            'Add the direct connect band and structures

            If GroundElevationDown(SelSet(1)) = 0 Then
                ' Rim elevation of the downstream structure of SelSet(1). A GroundElevationDown of
                ' 0 means none was entered, so MCV is added above the top of the pipe (InvD +
                ' PRise) instead: InvD 100, PRise 1.5 and MCV 3 give 104.5.
                RVal = MCV + InvD(SelSet(1)) + PRise(SelSet(1))
            Else
                RVal = GroundElevationDown(SelSet(1))
            End If

            ' Half of DStrLen is the distance from a structure's station to each of its faces.
            ' Types 7 and 8 get 0, so the box and pipe run to the station itself.
            Select Case Inltype(DnsLn(SelSet(1)))
                Case 7, 8
                    LenStruct = 0
                Case Else
                    LenStruct = (DStrLen * 0.5)
            End Select
            ' The downstream structure is drawn only when SelSet(1) has a downstream line and that
            ' line is neither type 7 nor type 8; otherwise the profile begins at XCord(0) with no
            ' box.
            If (DnsLn(SelSet(1)) <> 0) And (Inltype(DnsLn(SelSet(1))) <> 7) And (Inltype(DnsLn(SelSet(1))) <> 8) Then

                ' A filled base PBoxWidth deep under the invert, LenStruct either side of
                ' XCord(0). DXF SOLID takes its third and fourth corners in crossed order, so
                ' listing the top pair and then the bottom pair, left before right, fills a
                ' rectangle rather than a bow tie.
                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "SOLID")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMPROFILE")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, XCord(0) - LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((InvD(SelSet(1)) - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, XCord(0) + LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ((InvD(SelSet(1)) - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, " 12")
                PrintLine(OutputFile, XCord(0) - LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 22")
                PrintLine(OutputFile, ((InvD(SelSet(1)) - BeginY - PBoxWidth) * EMult) + ProfY1)
                PrintLine(OutputFile, " 13")
                PrintLine(OutputFile, XCord(0) + LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 23")
                PrintLine(OutputFile, ((InvD(SelSet(1)) - BeginY - PBoxWidth) * EMult) + ProfY1)
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")

                ' The left wall goes from the invert up to RVal, then the top runs across at RVal,
                ' and the right wall comes back down, forming an open box sitting on the base.
                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMPROFILE")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, XCord(0) - LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((InvD(SelSet(1)) - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, XCord(0) - LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")

                If GroundElevationDown(SelSet(1)) = 0 Then
                    RVal = MCV + InvD(SelSet(1)) + PRise(SelSet(1))
                Else
                    RVal = GroundElevationDown(SelSet(1))
                End If

                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")

                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMPROFILE")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, XCord(0) - LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, XCord(0) + LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")

                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMPROFILE")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, XCord(0) + LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, XCord(0) + LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ((InvD(SelSet(1)) - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")

            End If

            Dim DispSta As Single
            Dim DispSta1 As Integer
            Dim DispSta2 As Single

            ' Starting leader for the downstream structure. It is a short tick from 0.1 to 0.3
            ' vertical ticks (R * EMult) above the rim, a slanted jog over to LeaderLabX(0) rising
            ' TextJog, then a vertical run up to 1.5 ticks above the rim. With R = 5 and EMult =
            ' 10 those heights are 5, 15 and 75 units above the rim.
            If ProfLeadersOn Then
                If GroundElevationDown(SelSet(1)) = 0 Then
                    RVal = MCV + InvD(SelSet(1)) + PRise(SelSet(1))
                Else
                    RVal = GroundElevationDown(SelSet(1))
                End If

                ' The jog rises 2 * TextBack * E, that is 24 * E or 12 units at E = 0.5, whatever
                ' the distance from XCord(0) to LeaderLabX(0). The per-structure leaders later
                ' rise by exactly their horizontal distance instead.
                TextJog = (2 * TextBack) * E * TextAngle

                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMLABELS")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, XCord(0) + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.1 * R * EMult))
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, XCord(0) + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult))
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")

                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMLABELS")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, XCord(0) + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult))
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, LeaderLabX(0) + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + TextJog)
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")

                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMLABELS")

                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, LeaderLabX(0) + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + TextJog)
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, LeaderLabX(0) + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (1.5 * R * EMult))
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")

                D = 7 * E

                D = D * TextAngle

                'DISPLAY STARTING STATION

                DispSta = XCord(0)
                ' The station text splits XCord(0) into hundreds and a remainder: 1234.567 gives
                ' 12 and 34.567, shown as Sta 12+34.567, because 00.00# keeps at least two and at
                ' most three decimals.
                DispSta1 = Fix(DispSta / 100)
                DispSta2 = DispSta - (DispSta1 * 100)
                ' A remainder that rounds to 100 in the label format is carried into the hundreds.
                ' 1299.9996 leaves 99.9996, which formats as 100.00, so the label becomes Sta
                ' 13+00.00 instead of Sta 12+100.00.
                If Format(DispSta2, "00.00#") = Format(100, "00.00#") Then
                    DispSta1 += 1
                    DispSta2 = 0
                End If
                TextStr = "Sta " + Format(DispSta1, "0") + "+" + Format(DispSta2, "00.00#")

                ' The downstream line's name follows the station: its InLid text, or Line: and its
                ' number when InLid is empty. Nothing is appended when SelSet(1) has no downstream
                ' line.
                If DnsLn(SelSet(1)) > 0 Then
                    If InLid(DnsLn(SelSet(1))) = "" Then
                        TextStr = TextStr + " - Line: " + Format(DnsLn(SelSet(1)), "0")
                    Else
                        TextStr = TextStr + " - " + InLid(DnsLn(SelSet(1)))
                    End If
                End If
                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "TEXT")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMLABELS")
                PrintLine(OutputFile, " 10")
                ' The three labels are rotated 90 degrees (group 50) and stacked as columns at
                ' LeaderLabX - 0.5 * D, + 1.5 * D and + 3 * D. All of them start D above the top
                ' of the jog.
                PrintLine(OutputFile, LeaderLabX(0) + ProfY2 - (0.5 * D) + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + TextJog + D)
                PrintLine(OutputFile, " 40")
                PrintLine(OutputFile, D)
                PrintLine(OutputFile, "  1")
                PrintLine(OutputFile, TextStr)
                TextRot = 90
                PrintLine(OutputFile, " 50")
                PrintLine(OutputFile, TextRot)

                ' The elevation is called ground when there is no downstream line or the
                ' downstream type is 7 or 8, and rim otherwise, matching the cases where a
                ' structure box was drawn above.
                If DnsLn(SelSet(1)) = 0 Then
                    TextStr = "Grnd. El. " + Format(RVal, UnitFormat)
                Else

                    Select Case Inltype(DnsLn(SelSet(1)))
                        Case 7, 8
                            TextStr = "Grnd. El. " + Format(RVal, UnitFormat)
                        Case Else
                            TextStr = "Rim El. " + Format(RVal, UnitFormat)

                    End Select

                End If
                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "TEXT")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMLABELS")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, LeaderLabX(0) + ProfY2 + (1.5 * D) + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + TextJog + D)
                PrintLine(OutputFile, " 40")
                PrintLine(OutputFile, D)
                PrintLine(OutputFile, "  1")
                PrintLine(OutputFile, TextStr)
                TextRot = 90
                PrintLine(OutputFile, " 50")
                PrintLine(OutputFile, TextRot)

                ' The third column gives InvD of SelSet(1), the invert at the downstream end of
                ' the first line.
                TextStr = "Inv. El. " + Format(InvD(SelSet(1)), UnitFormat)
                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "TEXT")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMLABELS")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, LeaderLabX(0) + ProfY2 + (3 * D) + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + TextJog + D)
                PrintLine(OutputFile, " 40")
                PrintLine(OutputFile, D)
                PrintLine(OutputFile, "  1")
                PrintLine(OutputFile, TextStr)
                TextRot = 90
                PrintLine(OutputFile, " 50")
                PrintLine(OutputFile, TextRot)

            End If

            ' Each pass handles one selected line: XCord(CursorX - 1) is its downstream station
            ' and XCord(CursorX) its upstream one. RVal, LenStruct and LenStruct2, set at the top
            ' of the pass, are reused by the ground line and leaders further down the same pass.
            For CursorX = 1 To NLines Step 1
                'Add the profile connecting bands for the lines

                If EndElevations(SelSet(CursorX)) = 0 Then
                    ' Upstream rim of this line: EndElevations, or, when that is 0, MCV above the
                    ' top of the pipe at the upstream end (InvU + PRise).
                    RVal = MCV + InvU(SelSet(CursorX)) + PRise(SelSet(CursorX))
                Else
                    RVal = EndElevations(SelSet(CursorX))
                End If

                Dim GeUp As Single
                ' LenStruct trims the downstream end of the pipe by half the downstream
                ' structure's length, using the downstream line's type. LenStruct2 trims the
                ' upstream end, using this line's own type. Types 7 and 8 trim nothing.
                Select Case Inltype(DnsLn(SelSet(CursorX)))
                    Case 7, 8
                        LenStruct = 0
                    Case Else
                        LenStruct = (DStrLen * 0.5)
                End Select

                Dim LenStruct2 As Single
                Select Case Inltype(SelSet(CursorX))
                    Case 7, 8
                        LenStruct2 = 0
                    Case Else
                        LenStruct2 = (DStrLen * 0.5)
                End Select

                ' With no downstream line there is no structure at XCord(CursorX - 1), so the
                ' pipe, HGL and ground line run right up to that station. Stations 0 and 250 with
                ' DStrLen 4 normally give a pipe from 2 to 248; in this case it runs from 0 to
                ' 248.
                If DnsLn(SelSet(CursorX)) = 0 Then LenStruct = 0


                ' The pipe is outlined with four lines, in order from the upstream invert: the
                ' upstream wall up to the top (InvU + PRise), the top across to InvD + PRise at
                ' the downstream face, the downstream wall, and the invert back. The ends sit at
                ' the structure faces, not at the stations.
                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMPROFILE")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((InvU(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ((InvU(SelSet(CursorX)) - BeginY + PRise(SelSet(CursorX))) * EMult) + ProfY1)
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")

                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMPROFILE")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((InvU(SelSet(CursorX)) - BeginY + PRise(SelSet(CursorX))) * EMult) + ProfY1)
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, XCord(CursorX - 1) + LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ((InvD(SelSet(CursorX)) - BeginY + PRise(SelSet(CursorX))) * EMult) + ProfY1)
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")

                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMPROFILE")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, XCord(CursorX - 1) + LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((InvD(SelSet(CursorX)) - BeginY + PRise(SelSet(CursorX))) * EMult) + ProfY1)
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, XCord(CursorX - 1) + LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ((InvD(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")

                ' The invert line closes the outline back at the upstream face. With InvU 102 and
                ' InvD 100 it drops 2 elevation units, 20 drawing units at EMult 10, over the
                ' pipe's length.
                PrintLine(OutputFile, "  0")
                PrintLine(OutputFile, "LINE")
                PrintLine(OutputFile, "  8")
                PrintLine(OutputFile, "STORMPROFILE")
                PrintLine(OutputFile, " 10")
                PrintLine(OutputFile, XCord(CursorX - 1) + LenStruct + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 20")
                PrintLine(OutputFile, ((InvD(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, " 11")
                PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                PrintLine(OutputFile, " 21")
                PrintLine(OutputFile, ((InvU(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                PrintLine(OutputFile, "  6")
                PrintLine(OutputFile, "CONTINUOUS")
                PrintLine(OutputFile, " 62")
                PrintLine(OutputFile, "7")
                ' The upstream structure depends on this line's own type. Type 7 gets only a
                ' vertical line from the top of the pipe to the rim, type 8 gets nothing, and
                ' every other type gets the same filled base and open box as the downstream
                ' structure, LenStruct2 either side of XCord(CursorX).
                Select Case Inltype(SelSet(CursorX))
                    Case 7
                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMPROFILE")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((InvU(SelSet(CursorX)) + PRise(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 21")

                        If EndElevations(SelSet(CursorX)) = 0 Then
                            RVal = MCV + InvU(SelSet(CursorX)) + PRise(SelSet(CursorX))
                        Else
                            RVal = EndElevations(SelSet(CursorX))
                        End If

                        PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "7")
                    Case 8

                    Case Else
                        'profile of the drainage structure
                        PrintLine(OutputFile, "  0")
                        ' The same filled base as the downstream structure, here hung PBoxWidth
                        ' below InvU with its third and fourth corners in SOLID order.
                        PrintLine(OutputFile, "SOLID")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMPROFILE")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((InvU(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, XCord(CursorX) + LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, ((InvU(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 12")
                        PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 22")
                        PrintLine(OutputFile, ((InvU(SelSet(CursorX)) - BeginY - PBoxWidth) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 13")
                        PrintLine(OutputFile, XCord(CursorX) + LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 23")
                        PrintLine(OutputFile, ((InvU(SelSet(CursorX)) - BeginY - PBoxWidth) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "7")

                        ' The walls and top of the upstream structure rise from InvU to RVal, the
                        ' same rim value that the ground line and the leader use later in this
                        ' pass.
                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMPROFILE")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((InvU(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 21")

                        If EndElevations(SelSet(CursorX)) = 0 Then
                            RVal = MCV + InvU(SelSet(CursorX)) + PRise(SelSet(CursorX))
                        Else
                            RVal = EndElevations(SelSet(CursorX))
                        End If

                        PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "7")

                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMPROFILE")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)

                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, XCord(CursorX) + LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "7")

                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMPROFILE")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, XCord(CursorX) + LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, XCord(CursorX) + LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, ((InvU(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "7")

                End Select


                'DRAW CROSSING HERE

                If Crossing.Exist And SelSet(CursorX) > 0 Then

                    ' CrossConflict is given the line index, and the shape is drawn only if
                    ' Crossing.ConflictX and ConflictY are then nonzero and ConflictZ is positive.
                    ' Its horizontal place is ConflictLineDist measured from the downstream
                    ' station XCord(CursorX - 1).
                    CrossConflict(SelSet(CursorX))

                    If Crossing.ConflictX <> 0 And Crossing.ConflictY <> 0 And Crossing.ConflictZ > 0 Then
                        ' Shape 0 becomes an ELLIPSE and shape 1 a rectangle of four lines; any
                        ' other shape value draws nothing.
                        Select Case Crossing.Shape
                            Case 0
                                ' The center is at ConflictLineDist and ConflictZ + Ht / 2. Groups
                                ' 11/21 give the end of the major axis relative to the center,
                                ' here straight up by Ht / 2 * EMult, and groups 41/42 sweep the
                                ' full 0 to 2 pi.
                                PrintLine(OutputFile, "  0")
                                PrintLine(OutputFile, "ELLIPSE")

                                PrintLine(OutputFile, "  6")
                                PrintLine(OutputFile, "CONTINUOUS")
                                PrintLine(OutputFile, "  8")
                                PrintLine(OutputFile, "STORMPROFILE")
                                PrintLine(OutputFile, " 10")
                                PrintLine(OutputFile, XCord(CursorX - 1) + Crossing.ConflictLineDist + ProfY2 + ProfBegY2)
                                PrintLine(OutputFile, " 20")
                                PrintLine(OutputFile, ((Crossing.ConflictZ + (Crossing.Ht * 0.5) - BeginY) * EMult) + ProfY1)
                                PrintLine(OutputFile, " 11")
                                PrintLine(OutputFile, 0)
                                PrintLine(OutputFile, " 21")
                                PrintLine(OutputFile, Crossing.Ht * 0.5 * EMult)
                                PrintLine(OutputFile, " 40")
                                ' The minor-to-major ratio R / (E * 100) equals Scy / Scx, which
                                ' is 1 / EMult, so the horizontal half axis is Ht / 2 in true
                                ' units. Ht = 2 with EMult = 10 gives half axes of 10 up and 1
                                ' across, the same exaggeration as the grid.
                                PrintLine(OutputFile, R / (E * 100))
                                PrintLine(OutputFile, " 41")
                                PrintLine(OutputFile, 0)
                                PrintLine(OutputFile, " 42")
                                PrintLine(OutputFile, 2 * Math.PI)
                                PrintLine(OutputFile, " 62")
                                PrintLine(OutputFile, "7")

                            Case 1
                                ' A rectangle Wid wide, centered on the crossing, from ConflictZ
                                ' at the bottom to ConflictZ + Ht at the top: left side up, top
                                ' across, right side down, bottom back.
                                PrintLine(OutputFile, "  0")
                                PrintLine(OutputFile, "LINE")
                                PrintLine(OutputFile, "  8")
                                PrintLine(OutputFile, "STORMPROFILE")
                                PrintLine(OutputFile, " 10")
                                PrintLine(OutputFile, XCord(CursorX - 1) + Crossing.ConflictLineDist - (Crossing.Wid * 0.5) + ProfY2 + ProfBegY2)
                                PrintLine(OutputFile, " 20")
                                PrintLine(OutputFile, ((Crossing.ConflictZ - BeginY) * EMult) + ProfY1)
                                PrintLine(OutputFile, " 11")
                                PrintLine(OutputFile, XCord(CursorX - 1) + Crossing.ConflictLineDist - (Crossing.Wid * 0.5) + ProfY2 + ProfBegY2)
                                PrintLine(OutputFile, " 21")
                                PrintLine(OutputFile, ((Crossing.ConflictZ + Crossing.Ht - BeginY) * EMult) + ProfY1)
                                PrintLine(OutputFile, "  6")
                                PrintLine(OutputFile, "CONTINUOUS")
                                PrintLine(OutputFile, " 62")
                                PrintLine(OutputFile, "7")

                                PrintLine(OutputFile, "  0")
                                PrintLine(OutputFile, "LINE")
                                PrintLine(OutputFile, "  8")
                                PrintLine(OutputFile, "STORMPROFILE")
                                PrintLine(OutputFile, " 10")
                                PrintLine(OutputFile, XCord(CursorX - 1) + Crossing.ConflictLineDist - (Crossing.Wid * 0.5) + ProfY2 + ProfBegY2)
                                PrintLine(OutputFile, " 20")
                                PrintLine(OutputFile, ((Crossing.ConflictZ + Crossing.Ht - BeginY) * EMult) + ProfY1)
                                PrintLine(OutputFile, " 11")
                                PrintLine(OutputFile, XCord(CursorX - 1) + Crossing.ConflictLineDist + (Crossing.Wid * 0.5) + ProfY2 + ProfBegY2)
                                PrintLine(OutputFile, " 21")
                                PrintLine(OutputFile, ((Crossing.ConflictZ + Crossing.Ht - BeginY) * EMult) + ProfY1)
                                PrintLine(OutputFile, "  6")
                                PrintLine(OutputFile, "CONTINUOUS")
                                PrintLine(OutputFile, " 62")
                                PrintLine(OutputFile, "7")

                                PrintLine(OutputFile, "  0")
                                PrintLine(OutputFile, "LINE")
                                PrintLine(OutputFile, "  8")
                                PrintLine(OutputFile, "STORMPROFILE")
                                PrintLine(OutputFile, " 10")
                                PrintLine(OutputFile, XCord(CursorX - 1) + Crossing.ConflictLineDist + (Crossing.Wid * 0.5) + ProfY2 + ProfBegY2)
                                PrintLine(OutputFile, " 20")
                                PrintLine(OutputFile, ((Crossing.ConflictZ + Crossing.Ht - BeginY) * EMult) + ProfY1)
                                PrintLine(OutputFile, " 11")
                                PrintLine(OutputFile, XCord(CursorX - 1) + Crossing.ConflictLineDist + (Crossing.Wid * 0.5) + ProfY2 + ProfBegY2)
                                PrintLine(OutputFile, " 21")
                                PrintLine(OutputFile, ((Crossing.ConflictZ - BeginY) * EMult) + ProfY1)
                                PrintLine(OutputFile, "  6")
                                PrintLine(OutputFile, "CONTINUOUS")
                                PrintLine(OutputFile, " 62")
                                PrintLine(OutputFile, "7")

                                PrintLine(OutputFile, "  0")
                                PrintLine(OutputFile, "LINE")
                                PrintLine(OutputFile, "  8")
                                PrintLine(OutputFile, "STORMPROFILE")
                                PrintLine(OutputFile, " 10")
                                PrintLine(OutputFile, XCord(CursorX - 1) + Crossing.ConflictLineDist + (Crossing.Wid * 0.5) + ProfY2 + ProfBegY2)
                                PrintLine(OutputFile, " 20")
                                PrintLine(OutputFile, ((Crossing.ConflictZ - BeginY) * EMult) + ProfY1)
                                PrintLine(OutputFile, " 11")
                                PrintLine(OutputFile, XCord(CursorX - 1) + Crossing.ConflictLineDist - (Crossing.Wid * 0.5) + ProfY2 + ProfBegY2)
                                PrintLine(OutputFile, " 21")
                                PrintLine(OutputFile, ((Crossing.ConflictZ - BeginY) * EMult) + ProfY1)
                                PrintLine(OutputFile, "  6")
                                PrintLine(OutputFile, "CONTINUOUS")
                                PrintLine(OutputFile, " 62")
                                PrintLine(OutputFile, "7")
                        End Select
                    End If
                End If

                'draw HGLs if results are available
                If ResultsAreCurrent And ProfHGLOn Then
                    ' HGLs are drawn only while ResultsAreCurrent and ProfHGLOn, all in color 5.
                    ' For a line with a jump, the grade reaches the end of the jump, JmpLoc +
                    ' JmpLen from the downstream station, at HgJ1. It then continues to HgUp at
                    ' the upstream face and to HgJ at the upstream station.
                    If Jump(SelSet(CursorX)) Then
                        'draw HGL Jump
                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMHGL")

                        ' With a downstream line, the grade starts at the downstream station at
                        ' HgJ of that line, the same point the previous pass ended on. It crosses
                        ' half the structure to HgDn at this pipe's downstream face, then goes
                        ' straight to the end of the jump at HgJ1.
                        If DnsLn(SelSet(CursorX)) > 0 Then
                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX - 1) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((HgJ(DnsLn(SelSet(CursorX))) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX - 1) + LenStruct + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((HgDn(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "5")

                            'draw the HGL Jump
                            PrintLine(OutputFile, "  0")
                            PrintLine(OutputFile, "LINE")
                            PrintLine(OutputFile, "  8")
                            PrintLine(OutputFile, "STORMHGL")
                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX - 1) + LenStruct + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((HgDn(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX - 1) + JmpLoc(SelSet(CursorX)) + JmpLen(SelSet(CursorX)) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((HgJ1(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "5")
                        Else
                            ' Without a downstream line, the grade starts at the station itself at
                            ' HgDn and rises to HgJ2 at JmpLoc. It then runs over JmpLen to HgJ1,
                            ' so the start of the jump is its own vertex.
                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX - 1) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((HgDn(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX - 1) + JmpLoc(SelSet(CursorX)) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((HgJ2(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "5")

                            PrintLine(OutputFile, "  0")
                            PrintLine(OutputFile, "LINE")
                            PrintLine(OutputFile, "  8")
                            PrintLine(OutputFile, "STORMHGL")
                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX - 1) + JmpLoc(SelSet(CursorX)) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((HgJ2(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX - 1) + JmpLoc(SelSet(CursorX)) + JmpLen(SelSet(CursorX)) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((HgJ1(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "5")

                        End If

                        'draw the upstream hydraulic jump
                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMHGL")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, XCord(CursorX - 1) + JmpLoc(SelSet(CursorX)) + JmpLen(SelSet(CursorX)) + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((HgJ1(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, XCord(CursorX - 1) + JmpLoc(SelSet(CursorX)) + JmpLen(SelSet(CursorX)) + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, ((HgJ1(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "5")

                        ' From the end of the jump the grade runs at HgJ1 to HgUp at the upstream
                        ' face, then across half the structure to HgJ of this line at
                        ' XCord(CursorX). The next line's segment starts from that same point.
                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMHGL")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, XCord(CursorX - 1) + JmpLoc(SelSet(CursorX)) + JmpLen(SelSet(CursorX)) + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((HgJ1(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)

                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, ((HgUp(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "5")

                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMHGL")

                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((HgUp(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, XCord(CursorX) + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, ((HgJ(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "5")
                    Else
                        'draw upstream hydraulic grade line
                        If DnsLn(SelSet(CursorX)) > 0 Then

                            ' Without a jump the grade is three segments. It goes from the
                            ' downstream station at the downstream line's HgJ to HgDn at the face,
                            ' along the pipe to HgUp at the upstream face, and across to this
                            ' line's HgJ at the upstream station.
                            PrintLine(OutputFile, "  0")
                            PrintLine(OutputFile, "LINE")
                            PrintLine(OutputFile, "  8")
                            PrintLine(OutputFile, "STORMHGL")
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "5")

                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX - 1) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((HgJ(DnsLn(SelSet(CursorX))) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX - 1) + LenStruct + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((HgDn(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)

                            PrintLine(OutputFile, "  0")
                            PrintLine(OutputFile, "LINE")
                            PrintLine(OutputFile, "  8")
                            PrintLine(OutputFile, "STORMHGL")
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "5")

                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX - 1) + LenStruct + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((HgDn(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((HgUp(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, "  0")
                            PrintLine(OutputFile, "LINE")
                            PrintLine(OutputFile, "  8")
                            PrintLine(OutputFile, "STORMHGL")
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "5")

                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((HgUp(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((HgJ(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        Else
                            ' With no downstream line the first segment is dropped, and the grade
                            ' starts at HgDn right at XCord(CursorX - 1).
                            PrintLine(OutputFile, "  0")
                            PrintLine(OutputFile, "LINE")
                            PrintLine(OutputFile, "  8")
                            PrintLine(OutputFile, "STORMHGL")
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "5")

                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX - 1) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((HgDn(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((HgUp(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, "  0")
                            PrintLine(OutputFile, "LINE")
                            PrintLine(OutputFile, "  8")
                            PrintLine(OutputFile, "STORMHGL")
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "5")

                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((HgUp(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((HgJ(SelSet(CursorX)) - BeginY) * EMult) + ProfY1)
                        End If


                    End If

                End If


                ' GeUp is the ground at the downstream end of this line: GroundElevationDown, or
                ' MCV above InvD + PRise when that is 0. It is used only by the straight ground
                ' line below.
                If GroundElevationDown(SelSet(CursorX)) = 0 Then
                    GeUp = MCV + InvD(SelSet(CursorX)) + PRise(SelSet(CursorX))
                Else
                    GeUp = GroundElevationDown(SelSet(CursorX))
                End If
                If ProfGrndOn Then
                    If SurfaceONEx Then
                        ' Existing ground is a chain of segments from point 0 through the stored
                        ' points for this line, with stations measured from XCord(CursorX - 1).
                        ' The chain stops at the first index whose station and elevation are both
                        ' 0, or after MaxGndPts segments, so a stored point at 0, 0 past index 0
                        ' ends it.
                        For ConnectingScanIndex = 1 To MaxGndPts Step 1
                            If ProfileStationsEx(SelSet(CursorX), ConnectingScanIndex) = 0 And ProfileElevationsEx(SelSet(CursorX), ConnectingScanIndex) = 0 Then Exit For
                            PrintLine(OutputFile, "  0")
                            PrintLine(OutputFile, "LINE")
                            PrintLine(OutputFile, "  8")
                            PrintLine(OutputFile, "STORMGRNDEXIST")
                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX - 1) + ProfileStationsEx(SelSet(CursorX), ConnectingScanIndex - 1) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((ProfileElevationsEx(SelSet(CursorX), ConnectingScanIndex - 1) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX - 1) + ProfileStationsEx(SelSet(CursorX), ConnectingScanIndex) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((ProfileElevationsEx(SelSet(CursorX), ConnectingScanIndex) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "9")
                        Next ConnectingScanIndex
                    End If

                    ' Proposed ground uses the same walk over ProfileStations and
                    ' ProfileElevations on layer STORMGRNDPROP. The existing-ground chain above
                    ' may be drawn as well.
                    If SurfaceON Then
                        For ConnectingScanIndex = 1 To MaxGndPts Step 1
                            If ProfileStations(SelSet(CursorX), ConnectingScanIndex) = 0 And ProfileElevations(SelSet(CursorX), ConnectingScanIndex) = 0 Then Exit For
                            PrintLine(OutputFile, "  0")
                            PrintLine(OutputFile, "LINE")
                            PrintLine(OutputFile, "  8")
                            PrintLine(OutputFile, "STORMGRNDPROP")
                            PrintLine(OutputFile, " 10")
                            PrintLine(OutputFile, XCord(CursorX - 1) + ProfileStations(SelSet(CursorX), ConnectingScanIndex - 1) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 20")
                            PrintLine(OutputFile, ((ProfileElevations(SelSet(CursorX), ConnectingScanIndex - 1) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, " 11")
                            PrintLine(OutputFile, XCord(CursorX - 1) + ProfileStations(SelSet(CursorX), ConnectingScanIndex) + ProfY2 + ProfBegY2)
                            PrintLine(OutputFile, " 21")
                            PrintLine(OutputFile, ((ProfileElevations(SelSet(CursorX), ConnectingScanIndex) - BeginY) * EMult) + ProfY1)
                            PrintLine(OutputFile, "  6")
                            PrintLine(OutputFile, "CONTINUOUS")
                            PrintLine(OutputFile, " 62")
                            PrintLine(OutputFile, "96")
                        Next ConnectingScanIndex
                    Else
                        ' Without a proposed surface, the ground is one straight line from GeUp at
                        ' the downstream face to RVal at the upstream face; RVal is the upstream
                        ' rim set at the top of this pass.
                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMGRND")

                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, XCord(CursorX - 1) + LenStruct + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((GeUp - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, XCord(CursorX) - LenStruct2 + ProfY2 + ProfBegY2)
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "96")
                    End If
                End If

                If ProfLineLabOn Then
                    'DISPLAY PIPESIZE AND SLOPE
                    D = 7 * E

                    D = D * TextAngle

                    Dim PrintX As Single
                    Dim PrintY As Single
                    ' The label anchor is at the middle of the pipe: halfway between the two
                    ' stations, and at the pipe's mid-height. InvU 102, InvD 100 and PRise 1.5
                    ' give 1 + 0.75 + 100 = 101.75, which is then mapped through BeginY and EMult
                    ' like every elevation.
                    PrintX = XCord(CursorX - 1) + 0.5 * (XCord(CursorX) - XCord(CursorX - 1)) + ProfY2 + ProfBegY2
                    PrintY = ((InvU(SelSet(CursorX)) - InvD(SelSet(CursorX))) * 0.5) + PRise(SelSet(CursorX)) * 0.5 + InvD(SelSet(CursorX))
                    PrintY = (PrintY - BeginY) * EMult + ProfY1

                    Dim metric As Boolean = GoMetric
                    If Not metric Then
                        ' The imperial label gives the rise in inches, with Chr(34) as the inch
                        ' mark, or rise x span when LType is not 0. Next comes the barrel count
                        ' when there is more than one, and the length goes in front. PRise 1.5,
                        ' InchesPerFt 12, a length of 250 and 2 barrels give 250Lf - 18" (2b).
                        If LType(SelSet(CursorX)) = 0 Then
                            TextStr = Format(PRise(SelSet(CursorX)) * InchesPerFt, "0") + Chr(34)
                        Else
                            TextStr = Format(PRise(SelSet(CursorX)) * InchesPerFt, "0") + Chr(34) + " x " + Format(PSpan(SelSet(CursorX)) * InchesPerFt, "0") + Chr(34)
                        End If
                        If BaseNodeCount(SelSet(CursorX)) > 1 Then TextStr = TextStr + " (" + Format(BaseNodeCount(SelSet(CursorX)), "0") + "b)"
                        TextStr = Format(ReachLengths(SelSet(CursorX)), "0") + "Lf - " + TextStr
                    Else
                        ' Metric labels use UnitIn in place of the inch mark and show the length
                        ' with two decimals followed by m.
                        If metric = SLFlag Then
                            If LType(SelSet(CursorX)) = 0 Then
                                TextStr = Format(PRise(SelSet(CursorX)) * InchesPerFt, "0") + UnitIn
                            Else
                                TextStr = Format(PRise(SelSet(CursorX)) * InchesPerFt, "0") + " x " + Format(PSpan(SelSet(CursorX)) * InchesPerFt, "0") + UnitIn
                            End If
                            If BaseNodeCount(SelSet(CursorX)) > 1 Then TextStr = TextStr + " (" + Format(BaseNodeCount(SelSet(CursorX)), "0") + "b)"
                            TextStr = Format(ReachLengths(SelSet(CursorX)), "0.00") + "m - " + TextStr
                        End If
                    End If

                    ' The slope SLInv is shown as a percent: 0.008 becomes 0.8 before UnitFormat
                    ' is applied, giving for example @ 0.80% when UnitFormat keeps two decimals.
                    TextStr = TextStr + " @ " + Format(SLInv(SelSet(CursorX)) * 100, UnitFormat) + "%"

                    'OPTIMIZED SIZE TEXT LOCATION
                    'OPTION TO PLACE NEXT TO EACH PIPE RUN OR ALL ALONG TOP
                    ReDim LabelY(NLines)
                    ' When LabelY(CursorX) holds a nonzero elevation, the label becomes a callout.
                    ' A vertical leader rises from the pipe's mid-height to LabelY, a horizontal
                    ' tick D long follows, and left-justified unrotated text starts 2 * D past the
                    ' leader, half D below the tick.
                    If LabelY(CursorX) <> 0 Then
                        PrintX = XCord(CursorX - 1) + 0.5 * (XCord(CursorX) - XCord(CursorX - 1))
                        PrintY = ((InvU(SelSet(CursorX)) - InvD(SelSet(CursorX))) * 0.5) + PRise(SelSet(CursorX)) * 0.5 + InvD(SelSet(CursorX))
                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMLABELS")
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "7")
                        PrintLine(OutputFile, " 10")

                        PrintLine(OutputFile, ProfY2 + PrintX)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((PrintY - BeginY) * EMult) + ProfY1)

                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, ProfY2 + PrintX)
                        PrintLine(OutputFile, " 21")

                        PrintLine(OutputFile, ((LabelY(CursorX) - BeginY) * EMult) + ProfY1)

                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "LINE")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMLABELS")
                        PrintLine(OutputFile, "  6")
                        PrintLine(OutputFile, "CONTINUOUS")
                        PrintLine(OutputFile, " 62")
                        PrintLine(OutputFile, "7")

                        PrintLine(OutputFile, " 10")

                        PrintLine(OutputFile, ProfY2 + PrintX)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((LabelY(CursorX) - BeginY) * EMult) + ProfY1)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, ProfY2 + PrintX + D)
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, ((LabelY(CursorX) - BeginY) * EMult) + ProfY1)


                        PrintX = ProfY2 + PrintX + (2 * D)
                        PrintY = ((LabelY(CursorX) - BeginY) * EMult) - (0.5 * D) + ProfY1

                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "TEXT")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMLABELS")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, PrintX)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, PrintX)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, PrintY)
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, PrintY)
                        PrintLine(OutputFile, " 40")
                        PrintLine(OutputFile, D)
                        PrintLine(OutputFile, "  1")
                        PrintLine(OutputFile, TextStr)
                        TextRot = 0
                        PrintLine(OutputFile, " 50")
                        PrintLine(OutputFile, TextRot)
                        PrintLine(OutputFile, " 72")
                        PrintLine(OutputFile, "0")
                    Else

                        ' The text is rotated to follow the pipe: the slope angle in degrees
                        ' (57.29578 per radian), multiplied by EMult to tilt with the exaggerated
                        ' view. SLInv 0.01 gives 0.573 degrees, and times EMult 10 that is 5.73.
                        TextRot = Math.Atan(SLInv(SelSet(CursorX)))
                        TextRot = TextRot * 57.29578
                        TextRot = TextRot * EMult

                        ' When the HGL is drawn, the label moves below the pipe so it does not sit
                        ' on the grade line. It drops by half the pipe height measured across the
                        ' tilted pipe, then 1.5 * D more. PRise 1.5 at 5.73 degrees with EMult 10
                        ' moves it down 7.54 plus 5.25 units.
                        If ProfHGLOn And ResultsAreCurrent Then
                            PrintY = PrintY - (0.5 * PRise(SelSet(CursorX)) / Math.Cos(TextRot / 57.29578) * EMult)
                            PrintY = PrintY - (D * 1.5)
                        End If

                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "TEXT")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMLABELS")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, PrintX)
                        PrintLine(OutputFile, " 11")
                        PrintLine(OutputFile, PrintX)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, PrintY)
                        PrintLine(OutputFile, " 21")
                        PrintLine(OutputFile, PrintY)
                        PrintLine(OutputFile, " 40")
                        PrintLine(OutputFile, D)
                        PrintLine(OutputFile, "  1")
                        PrintLine(OutputFile, TextStr)
                        PrintLine(OutputFile, " 50")
                        PrintLine(OutputFile, TextRot)
                        PrintLine(OutputFile, " 72")
                        PrintLine(OutputFile, "1")
                    End If
                End If

                ' Leader for the upstream structure of this line, at XCord(CursorX). It is a short
                ' tick 0.1 to 0.3 vertical ticks above RVal, a slant over to LeaderLabX(CursorX),
                ' then a run up to 1.5 ticks above the rim.
                If ProfLeadersOn Then

                    PrintLine(OutputFile, "  0")
                    PrintLine(OutputFile, "LINE")
                    PrintLine(OutputFile, "  8")
                    PrintLine(OutputFile, "STORMLABELS")
                    PrintLine(OutputFile, "  6")
                    PrintLine(OutputFile, "CONTINUOUS")
                    PrintLine(OutputFile, " 62")
                    PrintLine(OutputFile, "7")
                    PrintLine(OutputFile, " 10")

                    PrintLine(OutputFile, XCord(CursorX) + ProfY2 + ProfBegY2)
                    PrintLine(OutputFile, " 20")
                    PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.1 * R * EMult))

                    PrintLine(OutputFile, " 11")
                    PrintLine(OutputFile, XCord(CursorX) + ProfY2 + ProfBegY2)
                    PrintLine(OutputFile, " 21")
                    PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult))

                    ' The slant rises by the horizontal distance it covers, so it always runs at
                    ' 45 degrees in drawing units; LeaderLabX 260 against XCord 250 rises 10. The
                    ' label columns then start D above its upper end.
                    PrintLine(OutputFile, "  0")
                    PrintLine(OutputFile, "LINE")
                    PrintLine(OutputFile, "  8")
                    PrintLine(OutputFile, "STORMLABELS")
                    PrintLine(OutputFile, "  6")
                    PrintLine(OutputFile, "CONTINUOUS")
                    PrintLine(OutputFile, " 62")
                    PrintLine(OutputFile, "7")
                    PrintLine(OutputFile, " 10")

                    PrintLine(OutputFile, XCord(CursorX) + ProfY2 + ProfBegY2)
                    PrintLine(OutputFile, " 20")
                    PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult))

                    PrintLine(OutputFile, " 11")
                    PrintLine(OutputFile, LeaderLabX(CursorX) + ProfY2 + ProfBegY2)
                    PrintLine(OutputFile, " 21")
                    PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + Math.Abs(LeaderLabX(CursorX) - XCord(CursorX)))

                    PrintLine(OutputFile, "  0")
                    PrintLine(OutputFile, "LINE")
                    PrintLine(OutputFile, "  8")
                    PrintLine(OutputFile, "STORMLABELS")
                    PrintLine(OutputFile, "  6")
                    PrintLine(OutputFile, "CONTINUOUS")
                    PrintLine(OutputFile, " 62")
                    PrintLine(OutputFile, "7")
                    PrintLine(OutputFile, " 10")

                    PrintLine(OutputFile, LeaderLabX(CursorX) + ProfY2 + ProfBegY2)
                    PrintLine(OutputFile, " 20")
                    PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + Math.Abs(LeaderLabX(CursorX) - XCord(CursorX)))
                    PrintLine(OutputFile, " 11")
                    PrintLine(OutputFile, LeaderLabX(CursorX) + ProfY2 + ProfBegY2)
                    PrintLine(OutputFile, " 21")
                    PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (1.5 * R * EMult))

                    'DISPLAY STARTING STATION

                    DispSta = XCord(CursorX)
                    ' The same hundreds-plus-remainder split and carry to the next hundred as the
                    ' downstream label, applied to XCord(CursorX).
                    DispSta1 = Fix(DispSta / 100)
                    DispSta2 = DispSta - (DispSta1 * 100)
                    If Format(DispSta2, "00.00#") = Format(100, "00.00#") Then
                        DispSta1 += 1
                        DispSta2 = 0
                    End If
                    TextStr = "Sta " + Format(DispSta1, "0") + "+" + Format(DispSta2, "00.00#")

                    ' The structure is named after this line: its InLid, or Line: and the SelSet
                    ' index when InLid is empty.
                    If InLid(SelSet(CursorX)) = "" Then
                        TextStr = TextStr + " - Line: " + Format(SelSet(CursorX), "0")
                    Else
                        TextStr = TextStr + " - " + InLid(SelSet(CursorX))
                    End If

                    PrintLine(OutputFile, "  0")
                    PrintLine(OutputFile, "TEXT")
                    PrintLine(OutputFile, "  8")
                    PrintLine(OutputFile, "STORMLABELS")
                    PrintLine(OutputFile, " 10")
                    PrintLine(OutputFile, LeaderLabX(CursorX) + ProfY2 - (0.5 * D) + ProfBegY2)
                    PrintLine(OutputFile, " 20")
                    PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + Math.Abs(LeaderLabX(CursorX) - XCord(CursorX)) + D)
                    PrintLine(OutputFile, " 40")
                    PrintLine(OutputFile, D)
                    PrintLine(OutputFile, "  1")
                    PrintLine(OutputFile, TextStr)
                    TextRot = 90
                    PrintLine(OutputFile, " 50")
                    PrintLine(OutputFile, TextRot)

                    ' Unlike the downstream label, this one reads Rim El. for every type,
                    ' including 7 and 8.
                    TextStr = "Rim El. " + Format(RVal, UnitFormat)

                    PrintLine(OutputFile, "  0")
                    PrintLine(OutputFile, "TEXT")
                    PrintLine(OutputFile, "  8")
                    PrintLine(OutputFile, "STORMLABELS")
                    PrintLine(OutputFile, " 10")
                    PrintLine(OutputFile, LeaderLabX(CursorX) + ProfY2 + (1.5 * D) + ProfBegY2)
                    PrintLine(OutputFile, " 20")
                    PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + Math.Abs(LeaderLabX(CursorX) - XCord(CursorX)) + D)
                    PrintLine(OutputFile, " 40")
                    PrintLine(OutputFile, D)
                    PrintLine(OutputFile, "  1")
                    PrintLine(OutputFile, TextStr)
                    TextRot = 90
                    PrintLine(OutputFile, " 50")
                    PrintLine(OutputFile, TextRot)

                    ' The third column shows this line's outgoing invert, InvU, tagged Out.
                    TextStr = "Inv. El. " + Format(InvU(SelSet(CursorX)), UnitFormat)
                    TextStr = TextStr + " Out"

                    PrintLine(OutputFile, "  0")
                    PrintLine(OutputFile, "TEXT")
                    PrintLine(OutputFile, "  8")
                    PrintLine(OutputFile, "STORMLABELS")
                    PrintLine(OutputFile, " 10")
                    PrintLine(OutputFile, LeaderLabX(CursorX) + ProfY2 + (3 * D) + ProfBegY2)
                    PrintLine(OutputFile, " 20")
                    PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + Math.Abs(LeaderLabX(CursorX) - XCord(CursorX)) + D)
                    PrintLine(OutputFile, " 40")
                    PrintLine(OutputFile, D)
                    PrintLine(OutputFile, "  1")
                    PrintLine(OutputFile, TextStr)
                    TextRot = 90
                    PrintLine(OutputFile, " 50")
                    PrintLine(OutputFile, TextRot)

                    ' The fourth column, 4.5 * D across, gives the next selected line's downstream
                    ' invert at this same structure, tagged In. The last line has no next line, so
                    ' it gets no In label.
                    If CursorX < NLines Then
                        TextStr = "Inv. El. " + Format(InvD(SelSet(CursorX + 1)), UnitFormat)
                        TextStr = TextStr + " In"

                        PrintLine(OutputFile, "  0")
                        PrintLine(OutputFile, "TEXT")
                        PrintLine(OutputFile, "  8")
                        PrintLine(OutputFile, "STORMLABELS")
                        PrintLine(OutputFile, " 10")
                        PrintLine(OutputFile, LeaderLabX(CursorX) + ProfY2 + (4.5 * D) + ProfBegY2)
                        PrintLine(OutputFile, " 20")
                        PrintLine(OutputFile, ((RVal - BeginY) * EMult) + ProfY1 + (0.3 * R * EMult) + Math.Abs(LeaderLabX(CursorX) - XCord(CursorX)) + D)
                        PrintLine(OutputFile, " 40")
                        PrintLine(OutputFile, D)
                        PrintLine(OutputFile, "  1")
                        PrintLine(OutputFile, TextStr)
                        TextRot = 90
                        PrintLine(OutputFile, " 50")
                        PrintLine(OutputFile, TextRot)

                    End If

                End If
            Next CursorX


            ' Closes the ENTITIES section and ends the file; ENDSEC must come before EOF.
            PrintLine(OutputFile, "  0")
            PrintLine(OutputFile, "ENDSEC")

            PrintLine(OutputFile, "  0")
            PrintLine(OutputFile, "EOF")

            FileClose(OutputFile)

            ' The success message appears only after FileClose returns, so a failure while
            ' flushing the file is shown by the Catch instead.
            MessageBox.Show("DXF Profile Export Complete", "Export Profile to DXF", MessageBoxButton.OK)

        Catch ex As Exception
            ' Errors from opening or writing, such as a bad path or an index outside an array, end
            ' the export and only show their message; whatever was already written stays at
            ' DXFProfPath.
            MsgBox(ex.Message)
        Finally
            ' Runs on both paths, so the file number is released even when writing stopped
            ' partway.
            FileClose(OutputFile)
        End Try

    End Sub

End Class
