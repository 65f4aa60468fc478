' Reads a DXF drawing as plain text, one line at a time, to find its drawing limits and to load
' its lines, polylines, arcs and circles into shared arrays, each with a brush. DXF text comes in
' pairs of lines: a numeric group code, then its value. PreDXFBack runs first. It resets the
' arrays and takes the limits either from the HEADER $EXTMIN/$EXTMAX values or from a scan of the
' ENTITIES section. It then calls DXFBack, which reopens the file, records layer names and colour
' numbers, and turns each entity into segments or arc records. GetColor turns colour numbers into
' WPF colours for those brushes. Both routines share module fields: A1 holds the current line,
' StopMe ends the inner loops, and the counters track array size.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Math
Imports System.Windows.Media.Brushes

''' <summary>
''' All parsing state lives in module fields that PreDXFBack and DXFBack share, so a call to either
''' routine overwrites the current line, the stop flag and the counters left by the last one.
''' </summary>
Module DXFModule
    ''' <summary>
    ''' Holds the line just read. Because it is an Object, comparisons are late-bound: against a
    ''' string it is a text test, and in Select Case against numbers such as 8 or 10 the text is
    ''' turned into a number. A group code line with leading spaces, such as "  8", therefore still
    ''' matches Case 8.
    ''' </summary>
    Dim A1 As Object
    ''' <summary>
    ''' Receives value lines that the polyline header loops read and then drop, which keeps the
    ''' reads in step with the code/value pairs.
    ''' </summary>
    Dim B1 As Object
    ''' <summary>
    ''' Records the last section name reached ("HEADER" or "ENTITIES"). PreDXFBack sets it to
    ''' Nothing at the start and tests it to decide whether header limits were seen and whether an
    ''' entities section existed.
    ''' </summary>
    Dim E As Object
    Dim Dx10 As Single
    Dim Dx11 As Single
    Dim Dy20 As Single
    Dim Dy21 As Single
    ''' <summary>
    ''' TempX, TempY and TempR hold the centre and radius of the arc being scanned for limits, so
    ''' that its start and end angles can be turned into end points.
    ''' </summary>
    Dim TempX As Double
    Dim TempY As Double
    Dim TempR As Double
    ''' <summary>
    ''' XCoord and YCoord hold one arc end point while it is compared with the current limits.
    ''' </summary>
    Dim XCoord As Double
    Dim YCoord As Double
    ''' <summary>
    ''' Exit flag for the inner record loops. It is set to 1 when group code 0 (the start of the
    ''' next record) is read, or when $EXTMAX has been read. It goes back to 0 after each loop so
    ''' that the next loop, which tests the same flag, can run.
    ''' </summary>
    Dim StopMe As Integer
    ''' <summary>
    ''' Count of segments stored in DXFL and DXFLColor. It is raised before a slot is filled, so
    ''' entries start at index 1 and index 0 stays empty.
    ''' </summary>
    Dim LineX As Integer
    ''' <summary>
    ''' Count of arc and circle records in DXFA and DXFAColor, also filled from index 1.
    ''' </summary>
    Dim ArcX As Integer
    ''' <summary>
    ''' Number of layer entries in DXFLayer and DXFColor, filled from index 1 like the other stores.
    ''' </summary>
    Dim LayerNo As Integer

    ''' <summary>
    ''' Builds a Color from three fractions, each multiplied by 255 and converted to Byte with
    ''' rounding. For case 8, 0.502*255 = 128.01 gives 128. For case 12, 0.65*255 = 165.75 gives
    ''' 166. Ranges map several numbers onto one shade: 34 to 49 all give 0.5*255 = 127.5, which
    ''' rounds to 128, and 0.25*255 = 63.75, which gives 64, for (128,64,0).
    ''' </summary>
    Public Function GetColor(ByVal ColorNo As Integer) As Color
        Dim MyConst As Integer = 255

        Select Case ColorNo
            ' Numbers 0 and 7 both give black, and 10 gives the same pure red as 1.
            Case 0
                Return Color.FromRgb(0 * MyConst, 0 * MyConst, 0 * MyConst)
            Case 1
                Return Color.FromRgb(1 * MyConst, 0 * MyConst, 0 * MyConst)
            Case 2
                Return Color.FromRgb(1 * MyConst, 1 * MyConst, 0 * MyConst)
            Case 3
                Return Color.FromRgb(0 * MyConst, 1 * MyConst, 0 * MyConst)
            Case 4
                Return Color.FromRgb(0 * MyConst, 1 * MyConst, 1 * MyConst)
            Case 5
                Return Color.FromRgb(0 * MyConst, 0 * MyConst, 1 * MyConst)
            Case 6
                Return Color.FromRgb(1 * MyConst, 0 * MyConst, 1 * MyConst)
            Case 7
                Return Color.FromRgb(0 * MyConst, 0 * MyConst, 0 * MyConst)
            Case 8
                Return Color.FromRgb((0.502 * MyConst), (0.502 * MyConst), (0.502 * MyConst))
            Case 9
                Return Color.FromRgb((0.753 * MyConst), (0.753 * MyConst), (0.753 * MyConst))
            Case 10
                Return Color.FromRgb(1 * MyConst, 0 * MyConst, 0 * MyConst)
            Case 11
                Return Color.FromRgb((1 * MyConst), (0.5 * MyConst), (0.5 * MyConst))
            Case 12
                Return Color.FromRgb((0.65 * MyConst), (0 * MyConst), (0 * MyConst))
            Case 13
                Return Color.FromRgb((0.65 * MyConst), (0.325 * MyConst), (0.325 * MyConst))
            Case 14
                Return Color.FromRgb((0.5 * MyConst), (0 * MyConst), (0 * MyConst))
            Case 15
                Return Color.FromRgb((0.5 * MyConst), (0.25 * MyConst), (0.25 * MyConst))
            Case 16
                Return Color.FromRgb((0.3 * MyConst), (0 * MyConst), (0 * MyConst))
            Case 17
                Return Color.FromRgb((0.3 * MyConst), (0.15 * MyConst), (0.15 * MyConst))
            Case 18
                Return Color.FromRgb((0.15 * MyConst), (0 * MyConst), (0 * MyConst))
            Case 19
                Return Color.FromRgb((0.15 * MyConst), (0.075 * MyConst), (0.075 * MyConst))
            Case 20
                Return Color.FromRgb((1 * MyConst), (0.25 * MyConst), (0 * MyConst))
            Case 21
                Return Color.FromRgb((1 * MyConst), (0.625 * MyConst), (0.5 * MyConst))
            Case 22
                Return Color.FromRgb((0.65 * MyConst), (0.1625 * MyConst), (0 * MyConst))
            Case 23
                Return Color.FromRgb((0.65 * MyConst), (0.4 * MyConst), (0.325 * MyConst))
            Case 24
                Return Color.FromRgb((0.5 * MyConst), (0.125 * MyConst), (0 * MyConst))
            Case 25
                Return Color.FromRgb((0.5 * MyConst), (0.3125 * MyConst), (0.25 * MyConst))
            Case 30 To 33
                Return Color.FromRgb((1 * MyConst), (0.5 * MyConst), (0 * MyConst))
            Case 34 To 49
                Return Color.FromRgb((0.5 * MyConst), (0.25 * MyConst), (0 * MyConst))
            Case 50
                Return Color.FromRgb((1 * MyConst), (1 * MyConst), (0 * MyConst))
            Case 51 To 53
                Return Color.FromRgb((1 * MyConst), (1 * MyConst), (0.5 * MyConst))
            Case 54 To 69
                Return Color.FromRgb((0.5 * MyConst), (0.5 * MyConst), (0 * MyConst))
            Case 70 To 73
                Return Color.FromRgb((0.5 * MyConst), (1 * MyConst), (0 * MyConst))
            Case 74 To 79
                Return Color.FromRgb((0.25 * MyConst), (0.5 * MyConst), (0 * MyConst))
            Case 80 To 89
                Return Color.FromRgb((0.25 * MyConst), (1 * MyConst), (0 * MyConst))
            Case 90
                Return Color.FromRgb((0 * MyConst), (1 * MyConst), (0 * MyConst))
            Case 91 To 93
                Return Color.FromRgb((0.5 * MyConst), (1 * MyConst), (0.5 * MyConst))
            Case 94 To 99
                Return Color.FromRgb((0 * MyConst), (0.5 * MyConst), (0 * MyConst))
            Case 100
                Return Color.FromRgb((0 * MyConst), (1 * MyConst), (0.25 * MyConst))
            Case 110 To 113
                Return Color.FromRgb((0 * MyConst), (1 * MyConst), (0.5 * MyConst))
            Case 114 To 129
                Return Color.FromRgb((0 * MyConst), (0.5 * MyConst), (0.25 * MyConst))
            Case 130
                Return Color.FromRgb((0 * MyConst), (1 * MyConst), (1 * MyConst))
            Case 131 To 133
                Return Color.FromRgb((0.5 * MyConst), (1 * MyConst), (1 * MyConst))
            Case 134
                Return Color.FromRgb((0 * MyConst), (0.5 * MyConst), (0.5 * MyConst))
            Case 135 To 149
                Return Color.FromRgb((0.25 * MyConst), (0.5 * MyConst), (0.5 * MyConst))
            Case 150 To 153
                Return Color.FromRgb((0 * MyConst), (0.5 * MyConst), (1 * MyConst))
            Case 154 To 159
                Return Color.FromRgb((0 * MyConst), (0.25 * MyConst), (0.5 * MyConst))
            Case 160 To 169
                Return Color.FromRgb((0 * MyConst), (0.25 * MyConst), (1 * MyConst))
            Case 170
                Return Color.FromRgb((0 * MyConst), (0 * MyConst), (1 * MyConst))
            Case 171 To 173
                Return Color.FromRgb((0.5 * MyConst), (0.5 * MyConst), (1 * MyConst))
            Case 174
                Return Color.FromRgb((0 * MyConst), (0 * MyConst), (0.5 * MyConst))
            Case 175 To 179
                Return Color.FromRgb((0.25 * MyConst), (0.25 * MyConst), (0.5 * MyConst))
            Case 180 To 189
                Return Color.FromRgb((0.25 * MyConst), (0 * MyConst), (1 * MyConst))
            Case 190 To 193
                Return Color.FromRgb((0.5 * MyConst), (0 * MyConst), (1 * MyConst))
            Case 194 To 209
                Return Color.FromRgb((0.25 * MyConst), (0 * MyConst), (0.5 * MyConst))
            Case 210
                Return Color.FromRgb((1 * MyConst), (0.25 * MyConst), (1 * MyConst))
            Case 211 To 213
                Return Color.FromRgb((1 * MyConst), (0.5 * MyConst), (1 * MyConst))
            Case 214
                Return Color.FromRgb((0.5 * MyConst), (0 * MyConst), (0.5 * MyConst))
            Case 215 To 229
                Return Color.FromRgb((0.5 * MyConst), (0.25 * MyConst), (0.5 * MyConst))
            Case 230 To 233
                Return Color.FromRgb((1 * MyConst), (0 * MyConst), (0.5 * MyConst))
            Case 234 To 239
                Return Color.FromRgb((0.5 * MyConst), (0 * MyConst), (0.25 * MyConst))
            Case 240 To 254
                Return Color.FromRgb((1 * MyConst), (0 * MyConst), (0.25 * MyConst))
            Case 255
                Return Color.FromRgb((1 * MyConst), (1 * MyConst), (1 * MyConst))
            Case Is > 255, Is < 0
            ' Any number from 0 to 255 without its own case, such as 26 to 29 or 101 to 109, lands
            ' here. It gets light grey, 0.753*255 = 192.015, or (192,192,192), the same as 9.
            Case Else
                Return Color.FromRgb((0.753 * MyConst), (0.753 * MyConst), (0.753 * MyConst))
        End Select
    End Function

    ''' <summary>
    ''' Reads DXFFilePath up to twice. The first pass looks only for header limits; if they give a
    ''' positive max X, it hands straight over to DXFBack. Otherwise a second pass computes min/max
    ''' from LINE, POLYLINE, LWPOLYLINE and ARC records in ENTITIES, then calls DXFBack if that
    ''' section was found. Any exception clears the limits, the flag and the file name and path.
    ''' </summary>
    Public Sub PreDXFBack()
        'This routine checks the bounding limits of the DXF file
        'and draws it as a background to the current project.
        '--------------------------------------------------------------------------
        'Allocate space

        ReDim DXFL(4, 0)
        ' Together with DXFL above, these cut every store back to the single unused slot 0.
        ' DXFBack restarts its counters and appends with ReDim Preserve but never clears the
        ' arrays itself, so this keeps lines, arcs, layers and brushes from an earlier file out of
        ' the new one.
        ReDim DXFA(5, 0)
        ReDim DXFLayer(0)
        ReDim DXFColor(0)
        ReDim DXFLColor(0)
        ReDim DXFAColor(0)

        ' A fresh start: StopMe must be 0 for the header loop to run, and E as Nothing means
        ' neither section has been seen yet.
        StopMe = 0
        E = Nothing

        ' The wait cursor stays on for the whole read. It is cleared after the entity scan, in the
        ' Catch block, or at the end of DXFBack on the header path.
        System.Windows.Input.Mouse.OverrideCursor = Cursors.Wait
        Dim dxfno As Integer

        Try

            ' FreeFile hands out an unused file number, which the legacy FileOpen, LineInput, EOF
            ' and FileClose calls then share. LineInput returns one text line without its line
            ' break.
            dxfno = FreeFile()
            FileOpen(dxfno, DXFFilePath, OpenMode.Input)

            'This loop goes through the DXF file to look for the EXTMIN,EXTMAX header data
            'By direct experience, this header data refers to the entire drawing within the DXF file,
            'including blocks.
            While EOF(dxfno) = False And StopMe <> 1 And A1 <> "ENTITIES"
                ' The first pass ends at end of file, once $EXTMAX has set StopMe, or when a line
                ' reads "ENTITIES". The And operators evaluate all three tests on each round.
                A1 = LineInput(dxfno)
                Select Case A1
                    Case "HEADER"
                        E = "HEADER"
                        A1 = LineInput(dxfno)
                        ' Reads header lines until "ENDSEC" or until StopMe is set. $EXTMAX is the
                        ' last value wanted, so setting StopMe there ends both this loop and the
                        ' outer one.
                        While StopMe <> 1 And A1 <> "ENDSEC"
                            A1 = LineInput(dxfno)
                            Select Case A1
                                ' After a variable name the reads go: code 10, X value, code 20, Y
                                ' value. Only the second and fourth reads are kept. For example,
                                ' lines "$EXTMIN", " 10", "250.5", " 20", "-40" give DXFMinX 250.5
                                ' and DXFMinY -40.
                                Case "$EXTMIN"
                                    A1 = LineInput(dxfno)
                                    A1 = LineInput(dxfno)
                                    DXFMinX = Val(A1)
                                    A1 = LineInput(dxfno)
                                    A1 = LineInput(dxfno)
                                    DXFMinY = Val(A1)
                                Case "$EXTMAX"
                                    A1 = LineInput(dxfno)
                                    A1 = LineInput(dxfno)
                                    DXFMaxX = Val(A1)
                                    A1 = LineInput(dxfno)
                                    A1 = LineInput(dxfno)
                                    DXFMaxY = Val(A1)
                                    StopMe = 1
                                Case Else
                                    'cruise through file waiting to find what you're after

                            End Select
                        End While
                    Case Else 'not what you want, just reading through the file till you find the blocks
                End Select
            End While
            FileClose(dxfno)
            ' The header loop may leave StopMe at 1. It is cleared here because the scanning loops
            ' below test it.
            StopMe = 0

            ' E is still Nothing if no HEADER line was met, and a late-bound Nothing compares
            ' unequal to "HEADER", so that case falls through to the entity scan.
            If E <> "HEADER" Then
                'No header layer found to turn DXFBackOn to True.
                'E.g. header section turned off at the export level
                'So, use the hard way to find the min/max values
            Else
                ' Header limits are used only when DXFMaxX came out above 0. A header max X of 0
                ' or below sends the read through the entity scan instead.
                If DXFMaxX > 0 Then
                    'DXFMax Values have been found in the HEADER above, 
                    'otherwise go the hard way to find them.
                    DXFBackOn = True
                    DXFBack()
                    ' Exit Sub leaves through the Finally block. DXFBack has already cleared the
                    ' cursor at its end.
                    Exit Sub
                End If
            End If

            ' ---------------------------------------------------------
            ' Start of the hard way to find the min/max values of the DWG.
            ' ---------------------------------------------------------
            'Reset Dwg Limits to nil

            DXFMaxX = -100000000
            DXFMaxY = -100000000
            ' Min starts high and max low, so the first coordinate below 100000000 sets the
            ' minimum, and the first above -100000000 sets the maximum. A single line from (5,-3) to (12,4)
            ' gives X from 5 to 12 and Y from -3 to 4.
            DXFMinX = 100000000
            DXFMinY = 100000000

            ' The file is opened again because the first pass may have stopped anywhere. Reading
            ' starts over from the top.
            dxfno = FreeFile()
            FileOpen(dxfno, DXFFilePath, OpenMode.Input)

            'This loop goes through the DXF file to look for low-high values of Lines, Polylines and Arcs.
            '--------------------------------------------------------------------------------------------

            While EOF(dxfno) = False                                                    'Get to the last line of the DXF file

                ' Outside ENTITIES, each line is only compared as text with the section name, so
                ' code and value lines need not be paired here.
                A1 = LineInput(dxfno)

                Select Case A1
                    Case "ENTITIES"                                                     'Find the start of the Entities section
                        E = "ENTITIES"
                        A1 = LineInput(dxfno)
                        ' Within ENTITIES the loop acts on entity names. When a record loop stops
                        ' on code 0, the next read here is the name of the following record, so
                        ' back-to-back entities are all picked up. "ENDSEC" ends the section.
                        While A1 <> "ENDSEC"                                            'Go through line-by-line until the end of the Entities section
                            A1 = LineInput(dxfno)
                            Select Case A1
                                Case "LINE"                                             'Found a Line
                                    ' Each pass reads one group code. Every case except 0 also
                                    ' reads its value line, so the next read is again a code. Code
                                    ' 0 begins the next record, so the loop stops without reading
                                    ' on. Codes 10/20 (start) and 11/21 (end) both widen the
                                    ' limits.
                                    While StopMe <> 1                                   'Go line-by-line till end of Line data
                                        A1 = LineInput(dxfno)
                                        Select Case A1
                                            Case 8                                      'drawing layer
                                                A1 = LineInput(dxfno)
                                            Case 10                                     'low-high values of Lines
                                                A1 = LineInput(dxfno)
                                                If Val(A1) > DXFMaxX Then DXFMaxX = Val(A1)
                                                If Val(A1) < DXFMinX Then DXFMinX = Val(A1)
                                            Case 20
                                                A1 = LineInput(dxfno)
                                                If Val(A1) > DXFMaxY Then DXFMaxY = Val(A1)
                                                If Val(A1) < DXFMinY Then DXFMinY = Val(A1)
                                            Case 11
                                                A1 = LineInput(dxfno)
                                                If Val(A1) > DXFMaxX Then DXFMaxX = Val(A1)
                                                If Val(A1) < DXFMinX Then DXFMinX = Val(A1)
                                            Case 21
                                                A1 = LineInput(dxfno)
                                                If Val(A1) > DXFMaxY Then DXFMaxY = Val(A1)
                                                If Val(A1) < DXFMinY Then DXFMinY = Val(A1)
                                            Case 0                                      'end of Line data
                                                StopMe = 1
                                            Case Else
                                                'do nothing, cruise till you find what you're after
                                                '--------------------------------------------------
                                                A1 = LineInput(dxfno)
                                        End Select
                                    End While
                                    ' Cleared so the next record loop, which tests the same flag,
                                    ' can run.
                                    StopMe = 0

                                Case "POLYLINE"                                         'Found a Polyline
                                    'Polylines are made up of a sequence of Vertices.
                                    'Each Vertex contains the coordinates of an end of a line segment.
                                    'The End Vertex contains the X,Y coordinates of the end of the last line segment.
                                    Do Until A1 = "SEQEND"
                                        A1 = LineInput(dxfno)
                                        If A1 = "VERTEX" Then
                                            While StopMe <> 1
                                                A1 = LineInput(dxfno)
                                                Select Case A1
                                                    Case 8
                                                        A1 = LineInput(dxfno)
                                                    Case 10                             'Store the low-high values of the Polyline vertices
                                                        A1 = LineInput(dxfno)
                                                        If Val(A1) > DXFMaxX Then DXFMaxX = Val(A1)
                                                        If Val(A1) < DXFMinX Then DXFMinX = Val(A1)
                                                    Case 20
                                                        A1 = LineInput(dxfno)
                                                        If Val(A1) > DXFMaxY Then DXFMaxY = Val(A1)
                                                        If Val(A1) < DXFMinY Then DXFMinY = Val(A1)
                                                    Case 0
                                                        StopMe = 1
                                                    Case Else
                                                        'do nothing, cruise till you find what you'reafter
                                                        '------------------------------------------------------
                                                        A1 = LineInput(dxfno)
                                                End Select
                                            End While
                                            StopMe = 0
                                        End If
                                    Loop

                                Case "LWPOLYLINE"                                       'Found a LWPolyline
                                    'LWPolyline is made up of a sequence of Vertices.
                                    'Each Vertex contains the coordinates of an end of a line segment.
                                    'The End Vertex contains the X,Y coordinates of the end of the last line segment.
                                    While StopMe <> 1
                                        A1 = LineInput(dxfno)
                                        Select Case A1
                                            Case 8
                                                A1 = LineInput(dxfno)
                                            Case 10                                     'Store the low-high values of the Polyline vertices
                                                A1 = LineInput(dxfno)
                                                If Val(A1) > DXFMaxX Then DXFMaxX = Val(A1)
                                                If Val(A1) < DXFMinX Then DXFMinX = Val(A1)
                                            Case 20
                                                A1 = LineInput(dxfno)
                                                If Val(A1) > DXFMaxY Then DXFMaxY = Val(A1)
                                                If Val(A1) < DXFMinY Then DXFMinY = Val(A1)
                                            Case 0
                                                StopMe = 1
                                            Case Else
                                                'do nothing, cruise till you find what you'reafter
                                                '------------------------------------------------------
                                                A1 = LineInput(dxfno)
                                        End Select
                                    End While
                                    StopMe = 0

                                Case "ARC"                                              'Found an Arc
                                    'ARC data gives the coordinates of the centre of the arc and its radius.
                                    'To find the low-high values of the ARC, the low-high of the centre is
                                    'modified by the +/- radius to give the low-high of the entire arc (not quite true!)
                                    TempX = 0
                                    TempY = 0
                                    TempR = 0
                                    While StopMe <> 1
                                        A1 = LineInput(dxfno)
                                        Select Case A1
                                            Case 8
                                                A1 = LineInput(dxfno)
                                            Case 10
                                                A1 = LineInput(dxfno)
                                                TempX = Val(A1)
                                            Case 20
                                                A1 = LineInput(dxfno)
                                                TempY = Val(A1)
                                            Case 40
                                                A1 = LineInput(dxfno)
                                                TempR = Val(A1)
                                            Case 50
                                                A1 = LineInput(dxfno)
                                                ' Angles from codes 50 and 51 are in degrees and
                                                ' converted to radians, and each gives one end point
                                                ' on the circle. With centre (10,5), radius 2 and
                                                ' angle 90, X = 10 + 2·cos 90° ≈ 10 and Y = 5 + 2·1
                                                ' = 7. The centre and radius codes must come before
                                                ' the angles in the record.
                                                XCoord = TempX + (TempR * Cos(Val(A1) * PI / 180))
                                                If XCoord > DXFMaxX Then DXFMaxX = XCoord
                                                If XCoord < DXFMinX Then DXFMinX = XCoord
                                                YCoord = TempY + (TempR * Sin(Val(A1) * PI / 180))
                                                If YCoord > DXFMaxY Then DXFMaxY = YCoord
                                                If YCoord < DXFMinY Then DXFMinY = YCoord
                                            Case 51
                                                A1 = LineInput(dxfno)
                                                XCoord = TempX + (TempR * Cos(Val(A1) * PI / 180))
                                                If XCoord > DXFMaxX Then DXFMaxX = XCoord
                                                If XCoord < DXFMinX Then DXFMinX = XCoord
                                                YCoord = TempY + (TempR * Sin(Val(A1) * PI / 180))
                                                If YCoord > DXFMaxY Then DXFMaxY = YCoord
                                                If YCoord < DXFMinY Then DXFMinY = YCoord
                                            Case 0
                                                StopMe = 1
                                            Case Else
                                                'do nothing, cruise till you find what you'reafter
                                                '------------------------------------------------------
                                                A1 = LineInput(dxfno)
                                        End Select
                                    End While
                                    StopMe = 0

                                Case Else
                                    'do nothing, cruise through file until you find a Line, Polyline or Arc to record the 
                                    'Low-High values
                                    '------------------------------------------------------------------------------------------------------------------------
                            End Select
                        End While
                    Case Else
                        'do nothing, cruise through file until you find the Entities section
                        '-------------------------------------------------------------------
                End Select
            End While
            FileClose(dxfno)

            ' The cursor is cleared before either the error box or the load, so neither runs under
            ' the wait cursor.
            System.Windows.Input.Mouse.OverrideCursor = Nothing

            'Draw the DXF file to MAIN if entities were found
            If E <> "ENTITIES" Then
                ' Without an ENTITIES line there is nothing to load. Max is reset to 0 and min to
                ' 100000000, and the background flag is turned off.
                Msg = "No DXF drawing entities found."
                System.Windows.MessageBox.Show(Msg, "DXF Import Error", MessageBoxButton.OK, MessageBoxImage.Error)
                'E.g. if Export has TIN or other layers exclusively selected.

                DXFMaxX = 0
                DXFMaxY = 0
                DXFMinX = 100000000
                DXFMinY = 100000000

                DXFBackOn = False
            Else
                ' The limits from the scan stand, the flag is turned on, and DXFBack loads the
                ' entities.
                DXFBackOn = True
                DXFBack()
            End If

        Catch ex As Exception
            ' Any failure while reading ends up here. It restores the cursor, shows the message,
            ' zeroes all four limits and clears the file name and path, leaving the background
            ' off.
            System.Windows.Input.Mouse.OverrideCursor = Nothing
            MsgBox(ex.Message)
            DXFBackOn = False
            DXFMaxX = 0
            DXFMaxY = 0
            DXFMinX = 0
            DXFMinY = 0
            DXFFilename = Nothing
            DXFFilePath = Nothing
        Finally
            'Close the file if an error occurs
            FileClose(dxfno)
        End Try
    End Sub

    ''' <summary>
    ''' A single pass that records each LAYER entry (name and colour number) and each entity in
    ''' ENTITIES. Lines and polylines become segments in DXFL, and arcs and circles become records
    ''' in DXFA, each with a brush. Layer colours are looked up while entities are read, so layers
    ''' count only if their entries come earlier in the file. PreDXFBack is expected to have reset
    ''' the arrays first.
    ''' </summary>
    Public Sub DXFBack()
        'This routine processes the DXF file and loads its drawing entities for display.

        '--------------------------------------------------------------------------
        'Misc variables needed
        '--------------------------------------------------------------------------
        CursorX = 0
        ' The counters restart at 0, but the arrays are not cleared here; PreDXFBack does that
        ' before calling.
        LineX = 0
        ArcX = 0
        LayerNo = 0
        ' True until the current polyline's first vertex has both coordinates, marking that this
        ' vertex has no previous point to link from.
        Dim PolyStart As Boolean = False
        Dim Closed As Boolean = False
        ' FirstX remembers the slot of a closed polyline's first segment, so the closing segment
        ' can return to its start point.
        Dim FirstX As Integer = 0
        ' Brush for the layer named in an LWPOLYLINE record. It is copied into each segment slot
        ' as that slot is opened.
        Dim LayerBrush As SolidColorBrush = Nothing

        Dim dxfno As Integer

        Try
            dxfno = FreeFile()
            FileOpen(dxfno, DXFFilePath, OpenMode.Input)

            While EOF(dxfno) <> True
                A1 = LineInput(dxfno)
                Select Case A1
                    Case "LAYER"
                        ' Each "LAYER" line opens one more slot, and ReDim Preserve grows both
                        ' arrays while keeping the entries already read. Code 2 gives the name and
                        ' code 62 the colour number, which ends the loop. For example, 2 "ROAD"
                        ' and 62 "1" give DXFLayer(n) = "ROAD" and DXFColor(n) = 1, later a red
                        ' brush.
                        LayerNo += 1
                        ReDim Preserve DXFLayer(LayerNo)
                        ReDim Preserve DXFColor(LayerNo)
                        While StopMe <> 1
                            A1 = LineInput(dxfno)
                            Select Case A1
                                Case 2
                                    A1 = LineInput(dxfno)
                                    DXFLayer(LayerNo) = A1
                                Case 62
                                    A1 = LineInput(dxfno)
                                    DXFColor(LayerNo) = Val(A1)
                                    StopMe = 1
                                Case Else
                                    A1 = LineInput(dxfno)
                                    'Cruise till you find what you're after
                                    '--------------------------------------
                            End Select
                        End While
                        StopMe = 0

                    Case "ENTITIES"
                        A1 = LineInput(dxfno)
                        ' Same walk as in PreDXFBack: entity names are matched here, and each
                        ' record loop stops on code 0 so the next name is read here.
                        While A1 <> "ENDSEC"
                            A1 = LineInput(dxfno)
                            Select Case A1
                                Case "LINE"
                                    LineX += 1
                                    ' ReDim Preserve can only resize the last dimension, which is
                                    ' why DXFL is laid out as (field, segment). Fields 1 to 4 are
                                    ' start X, start Y, end X and end Y, and each LINE adds one
                                    ' column.
                                    ReDim Preserve DXFL(4, LineX)
                                    ReDim Preserve DXFLColor(LineX)
                                    While StopMe <> 1
                                        A1 = LineInput(dxfno)
                                        Select Case A1
                                            Case 8 'drawing layer
                                                A1 = LineInput(dxfno)
                                                ' Layers are searched from 1 upward, and the first
                                                ' name equal to the entity's layer text wins. If
                                                ' none matches, the new slot's brush stays Nothing.
                                                ' CursorX is reused here only as the search index.
                                                For CursorX = 1 To UBound(DXFLayer)
                                                    If A1 = DXFLayer(CursorX) Then
                                                        DXFLColor(LineX) = New SolidColorBrush(GetColor(DXFColor(CursorX)))
                                                        Exit For
                                                    End If
                                                Next
                                            Case 10
                                                A1 = LineInput(dxfno)
                                                DXFL(1, LineX) = Val(A1)
                                            Case 20
                                                A1 = LineInput(dxfno)
                                                DXFL(2, LineX) = Val(A1)
                                            Case 11
                                                A1 = LineInput(dxfno)
                                                DXFL(3, LineX) = Val(A1)
                                            Case 21
                                                A1 = LineInput(dxfno)
                                                DXFL(4, LineX) = Val(A1)
                                            Case 62
                                                A1 = LineInput(dxfno)
                                                ' A colour number on the entity itself replaces the
                                                ' layer brush, except 256, which leaves the layer
                                                ' brush in place. A red layer brush followed by code
                                                ' 62 "3" becomes green (0,255,0).
                                                If Val(A1) <> 256 Then DXFLColor(LineX) = New SolidColorBrush(GetColor(Val(A1)))
                                            Case 0
                                                StopMe = 1
                                            Case Else
                                                'do nothing, cruise till you find what you'reafter
                                                '------------------------------------------------------
                                                A1 = LineInput(dxfno)
                                        End Select
                                    End While
                                    StopMe = 0

                                Case "POLYLINE"
                                    'Polylines are made up of a sequence of Vertices.
                                    'Each Vertex contains the coordinates of an end of a line segment.
                                    'The End Vertex contains the X,Y coordinates of the end of the last line segment.
                                    'Polylines can also be filled for hatched areas.
                                    'An identifying Flag code can be found in one of the fields in the Polyline record.

                                    ' Get to the end of the Polyline header ---------------
                                    PolyStart = True
                                    Closed = False
                                    ' Header data comes as pairs of a code line and a value line.
                                    ' Each value is read into B1 and dropped until code 70, the
                                    ' polyline flag, or code 0, which ends the header.
                                    Do
                                        A1 = LineInput(dxfno)
                                        If Val(A1) = 70 Or Val(A1) = 0 Then Exit Do
                                        B1 = LineInput(dxfno)
                                    Loop
                                    ' If the header stopped at code 70, its flag value is read
                                    ' next. If it stopped at code 0, A1 stays "0", Val gives 0,
                                    ' the polyline counts as open, and the vertex loop then reads
                                    ' the VERTEX name that follows.
                                    If Val(A1) = 70 Then A1 = LineInput(dxfno)
                                    ' Bit 1 of the flag value marks the polyline closed.
                                    ' FirstX is the index the first vertex segment will get once
                                    ' LineX is advanced.
                                    If (CInt(Val(A1)) And 1) = 1 Then
                                        ' A flag of 1 or 9 marks the polyline closed (9 And 1 =
                                        ' 1), while 8 leaves it open.
                                        Closed = True
                                        FirstX = LineX + 1
                                    End If

                                    ' Each VERTEX adds one segment slot. For vertices (0,0), (4,0)
                                    ' and (4,3) the slots become (0,0)-(0,0), because the first
                                    ' vertex has no predecessor, then (0,0)-(4,0) and (4,0)-(4,3).
                                    Do Until A1 = "SEQEND"
                                        A1 = LineInput(dxfno)
                                        Select Case A1
                                            Case "VERTEX"
                                                LineX += 1
                                                ReDim Preserve DXFL(4, LineX)
                                                ReDim Preserve DXFLColor(LineX)
                                                While StopMe <> 1
                                                    A1 = LineInput(dxfno)
                                                    Select Case A1
                                                        Case 8
                                                            A1 = LineInput(dxfno)
                                                            For CursorX = 1 To UBound(DXFLayer)
                                                                If A1 = DXFLayer(CursorX) Then
                                                                    DXFLColor(LineX) = New SolidColorBrush(GetColor(DXFColor(CursorX)))
                                                                    Exit For
                                                                End If
                                                            Next
                                                        Case 10
                                                            A1 = LineInput(dxfno)
                                                            DXFL(3, LineX) = Val(A1)
                                                        Case 20
                                                            A1 = LineInput(dxfno)
                                                            DXFL(4, LineX) = Val(A1)
                                                            ' Code 20 completes the vertex, so the segment's
                                                            ' start is taken here: from itself for the first
                                                            ' vertex, else from the previous slot's end. This
                                                            ' works only when 20 follows 10 within the vertex.
                                                            If PolyStart = True Then
                                                                DXFL(1, LineX) = DXFL(3, LineX)
                                                                DXFL(2, LineX) = DXFL(4, LineX)
                                                                PolyStart = False
                                                            Else
                                                                DXFL(1, LineX) = DXFL(3, (LineX - 1))
                                                                DXFL(2, LineX) = DXFL(4, (LineX - 1))
                                                            End If
                                                        Case 62
                                                            A1 = LineInput(dxfno)
                                                            If Val(A1) <> 256 Then DXFLColor(LineX) = New SolidColorBrush(GetColor(Val(A1)))
                                                        Case 0
                                                            StopMe = 1
                                                        Case Else
                                                            'do nothing, cruise till you find what you'reafter
                                                            '------------------------------------------------------
                                                            A1 = LineInput(dxfno)
                                                    End Select
                                                End While
                                                StopMe = 0
                                            Case Else
                                                'Do nothing, cruise through file until you find a Vertex to process
                                                '------------------------------------------------------------------------------------------------------------------------
                                        End Select
                                    Loop

                                    ' Adds one more segment, from the last vertex back to the
                                    ' start of slot FirstX, which is the first vertex. In the
                                    ' trace above this adds (4,3)-(0,0) with the first slot's
                                    ' brush.
                                    If Closed = True Then
                                        LineX += 1
                                        ReDim Preserve DXFL(4, LineX)
                                        ReDim Preserve DXFLColor(LineX)
                                        DXFL(1, LineX) = DXFL(3, (LineX - 1))
                                        DXFL(2, LineX) = DXFL(4, (LineX - 1))
                                        DXFL(3, LineX) = DXFL(1, FirstX)
                                        DXFL(4, LineX) = DXFL(2, FirstX)
                                        DXFLColor(LineX) = DXFLColor(FirstX)
                                    End If

                                    'process next polyline
                                    '---------------------

                                Case "LWPOLYLINE"
                                    'LWPolyline is made up of a sequence of Vertices.
                                    'Each Vertex contains the coordinates of an end of a line segment.
                                    'The End Vertex contains the X,Y coordinates of the end of the last line segment.

                                    Closed = False
                                    LayerBrush = Nothing

                                    ' Get to the end of the Polyline header ---------------
                                    PolyStart = True
                                    ' Code/value pairs are skipped until code 70. Unlike the
                                    ' POLYLINE header loop, code 0 does not end this one. The read
                                    ' after the loop is the flag value.
                                    Do
                                        A1 = LineInput(dxfno)
                                        If Val(A1) = 70 Then Exit Do
                                        B1 = LineInput(dxfno)
                                    Loop
                                    A1 = LineInput(dxfno)
                                    If (CInt(Val(A1)) And 1) = 1 Then
                                        Closed = True
                                        FirstX = LineX + 1
                                    End If

                                    ' In this one record, each code 10 opens a new slot carrying
                                    ' the current LayerBrush, and the code 20 after it sets the
                                    ' end and links the start to the previous slot. Code 62
                                    ' recolours the slot most recently opened, and code 70 repeats
                                    ' the closed test.
                                    While StopMe <> 1
                                        A1 = LineInput(dxfno)
                                        Select Case A1
                                            Case 8
                                                A1 = LineInput(dxfno)
                                                For CursorX = 1 To UBound(DXFLayer)
                                                    If A1 = DXFLayer(CursorX) Then
                                                        LayerBrush = New SolidColorBrush(GetColor(DXFColor(CursorX)))
                                                        Exit For
                                                    End If
                                                Next
                                            Case 10
                                                LineX += 1
                                                ReDim Preserve DXFL(4, LineX)
                                                ReDim Preserve DXFLColor(LineX)
                                                DXFLColor(LineX) = LayerBrush
                                                A1 = LineInput(dxfno)
                                                DXFL(3, LineX) = Val(A1)
                                            Case 20
                                                A1 = LineInput(dxfno)
                                                DXFL(4, LineX) = Val(A1)
                                                If PolyStart = True Then
                                                    DXFL(1, LineX) = DXFL(3, LineX)
                                                    DXFL(2, LineX) = DXFL(4, LineX)
                                                    PolyStart = False
                                                Else
                                                    DXFL(1, LineX) = DXFL(3, (LineX - 1))
                                                    DXFL(2, LineX) = DXFL(4, (LineX - 1))

                                                End If

                                            Case 62
                                                A1 = LineInput(dxfno)
                                                If Val(A1) <> 256 Then DXFLColor(LineX) = New SolidColorBrush(GetColor(Val(A1)))
                                            Case 0
                                                StopMe = 1
                                            Case 70
                                                A1 = LineInput(dxfno)
                                                If (CInt(Val(A1)) And 1) = 1 Then
                                                    Closed = True
                                                    ' LineX + 1 is the slot the next code 10 will open,
                                                    ' so FirstX points at the first segment still to
                                                    ' come.
                                                    FirstX = LineX + 1
                                                End If

                                            Case Else
                                                'Do nothing, cruise through file until you find a Vertex to process
                                                '------------------------------------------------------------------------------------------------------------------------
                                                A1 = LineInput(dxfno)
                                        End Select
                                    End While
                                    StopMe = 0

                                    ' Closes the shape just as for POLYLINE: last end back to the
                                    ' start of slot FirstX, with that slot's brush.
                                    If Closed = True Then
                                        LineX += 1
                                        ReDim Preserve DXFL(4, LineX)
                                        ReDim Preserve DXFLColor(LineX)
                                        DXFL(1, LineX) = DXFL(3, (LineX - 1))
                                        DXFL(2, LineX) = DXFL(4, (LineX - 1))
                                        DXFL(3, LineX) = DXFL(1, FirstX)
                                        DXFL(4, LineX) = DXFL(2, FirstX)
                                        DXFLColor(LineX) = DXFLColor(FirstX)
                                    End If

                                    'process next LW polyline
                                    '-----------------------


                                Case "ARC", "CIRCLE"
                                    ' ARC and CIRCLE share DXFA, with fields 1 to 5 holding centre
                                    ' X, centre Y, radius, start angle and end angle. A CIRCLE
                                    ' record has no angle codes, so fields 4 and 5 keep the new
                                    ' slot's default.
                                    ArcX += 1
                                    ReDim Preserve DXFA(5, ArcX)
                                    ReDim Preserve DXFAColor(ArcX)
                                    While StopMe <> 1
                                        A1 = LineInput(dxfno)
                                        Select Case A1
                                            Case 8
                                                A1 = LineInput(dxfno)
                                                For CursorX = 1 To UBound(DXFLayer)
                                                    If A1 = DXFLayer(CursorX) Then
                                                        DXFAColor(ArcX) = New SolidColorBrush(GetColor(DXFColor(CursorX)))
                                                        Exit For
                                                    End If
                                                Next
                                            Case 10
                                                A1 = LineInput(dxfno)
                                                DXFA(1, ArcX) = Val(A1)
                                            Case 20
                                                A1 = LineInput(dxfno)
                                                DXFA(2, ArcX) = Val(A1)
                                            Case 40
                                                A1 = LineInput(dxfno)
                                                DXFA(3, ArcX) = Val(A1)
                                            Case 50
                                                A1 = LineInput(dxfno)
                                                DXFA(4, ArcX) = Val(A1)
                                            Case 51
                                                A1 = LineInput(dxfno)
                                                DXFA(5, ArcX) = Val(A1)
                                            Case 62
                                                A1 = LineInput(dxfno)
                                                If Val(A1) <> 256 Then DXFAColor(ArcX) = New SolidColorBrush(GetColor(Val(A1)))
                                            Case 0
                                                StopMe = 1
                                            Case Else
                                                'do nothing, cruise till you find what you'reafter
                                                '------------------------------------------------------
                                                A1 = LineInput(dxfno)
                                        End Select
                                    End While
                                    StopMe = 0
                                Case Else
                                    'do nothing, cruise till you find a line, polyline or arc to process
                                    '-------------------------------------------------------------------
                            End Select
                        End While
                    Case Else
                        'Do nothing, cruise till you find DXF layer and/or entities section elements to print to screen
                        '-----------------------------------------------------------------------------
                End Select
            End While
            FileClose(dxfno)

        Catch ex As Exception
            ' Restores the cursor and shows the message. Segments, arcs and layers stored before
            ' the failure stay in the arrays.
            System.Windows.Input.Mouse.OverrideCursor = Nothing
            MsgBox(ex.Message)
        Finally
            FileClose(dxfno)
        End Try

        ' Clears the cursor on normal exit too, which covers the header path where PreDXFBack
        ' calls this routine before clearing the cursor itself.
        System.Windows.Input.Mouse.OverrideCursor = Nothing

    End Sub

End Module
