Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Reads the project written by SaveProjectFile from SwsFilePath, one value per line, in
    ''' exactly the order that method writes them. Nothing in the file is located by its heading
    ''' text, so each marker line is read and thrown away only to keep the position in step.
    ''' Everything from the extents after the DXF file path onward sits behind an EOF check, so a
    ''' file that ends early still loads, and the values it lacks keep whatever they held before the
    ''' call.
    ''' </summary>
    Sub OpenProjectFile()
        ' Used only as the comparison value for the unit flag in the second branch of the check
        ' below.
        Dim True1 As Boolean = True
        Dim Filenum As Integer
        Dim idx As Integer = 0
        Dim Line1 As String
        ' This starting value is replaced by the flag read from the file before it is ever
        ' compared.
        Dim ImperialBefore As Boolean = GoMetric

        Try

            ' FreeFile returns the next unused file number. Filenum must be set before anything
            ' can throw, because Finally closes it on every exit path.
            Filenum = FreeFile()
            FileOpen(Filenum, SwsFilePath, OpenMode.Input)

            ' The first line is the "Stormwater Studio Project File" header with the version. It
            ' is read only to move past it and is never checked.
            Line1 = LineInput(Filenum)

            ProjTitle = LineInput(Filenum)

            ' This is the GoMetric value saved with the file, as text such as "True" or "False".
            ' Assigning it to the Boolean converts the text.
            ImperialBefore = LineInput(Filenum)

            ' The file is refused when its unit flag differs from the current GoMetric. A flag of
            ' False means the file was saved in U.S. Customary units.
            If Not ImperialBefore = GoMetric Then
                If Not ImperialBefore Then
                    Msg = "The units of this file are in U.S. Customary"
                    Msg += vbCr + "Please reset your System Units to U.S. Customary before opening."
                ElseIf ImperialBefore = True1 Then
                    Msg = "The units of this file are in Metric."
                    Msg += vbCr + "Please reset your System Units to Metric before opening."
                End If

                MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK,
                                MessageBoxImage.Error)

                ' The early return below skips the rest of the method, so the project fields are
                ' reset here. The wait cursor has not been set yet, so it needs no reset.
                FileClose(Filenum)

                ProjTitle = ""
                INeedSaved.ProjectFile = False
                SwsFilename = ""
                Return
            End If

            Mouse.OverrideCursor = Cursors.Wait

            ' LastLineNo is the line count, and it sets the number of per-line blocks read below.
            ' It also sizes every later loop that runs once per line.
            LastLineNo = LineInput(Filenum)

            ' For example, 120 lines against a Max of 100 gives the trial message when
            ' My.Settings.IsReg is False, or the plain limit message when it is True. The file is
            ' then closed with nothing loaded.
            If LastLineNo > Max Then
                If Not My.Settings.IsReg Then
                    Msg = "This file contains " & LastLineNo.ToString & " Lines." & vbCr
                    Msg += "Trial verison is limited to " & Max.ToString & "."

                Else
                    Msg = "Number of Lines cannot exceed " & Format(Max, "##0")
                End If

                MessageBox.Show(Msg, "Open File Error", MessageBoxButton.OK, MessageBoxImage.Information)

                FileClose(Filenum)

                ProjTitle = ""
                INeedSaved.ProjectFile = False
                SwsFilename = ""
                ' Finally does not reset the cursor, and this return also skips the reset at the
                ' end, so it is cleared here.
                Mouse.OverrideCursor = Nothing
                LastLineNo = 0
                Return

            End If

            Dim More As Boolean

            ' Each line's block is a "New Line" marker and the saved line number, then 22 values,
            ' a Runoff marker and 4 values, then 3 * MaxComposite composite values. After that
            ' come a Tc marker, the method, 36 flow values, an Inlet marker and 16 inlet values.
            For CursorX = 1 To LastLineNo
                Line1 = LineInput(Filenum) ''title


                ' This is the line number written by the save. It is discarded, and the data goes
                ' into the slot given by the loop counter.
                Line1 = LineInput(Filenum)

                LId(CursorX) = LineInput(Filenum)
                DnsLn(CursorX) = LineInput(Filenum)

                ReachStartXs(CursorX) = LineInput(Filenum)
                YcrdD(CursorX) = LineInput(Filenum)

                ReachEndXs(CursorX) = LineInput(Filenum)
                Ycrd(CursorX) = LineInput(Filenum)
                Ang(CursorX) = LineInput(Filenum)
                Bearing(CursorX) = LineInput(Filenum)
                ReachLengths(CursorX) = LineInput(Filenum)
                LType(CursorX) = LineInput(Filenum)
                PRise(CursorX) = LineInput(Filenum)
                PSpan(CursorX) = LineInput(Filenum)
                InvD(CursorX) = LineInput(Filenum)
                SLInv(CursorX) = LineInput(Filenum)
                InvU(CursorX) = LineInput(Filenum)
                BaseNodeCount(CursorX) = LineInput(Filenum)
                ManningN(CursorX) = LineInput(Filenum)
                GroundElevationDown(CursorX) = LineInput(Filenum)
                EndElevations(CursorX) = LineInput(Filenum)
                Benching(CursorX) = LineInput(Filenum)
                StartHG(CursorX) = LineInput(Filenum)
                QOutLineNo(CursorX) = LineInput(Filenum)

                ' Runoff marker.
                Line1 = LineInput(Filenum)

                DQ(CursorX) = LineInput(Filenum)
                Area(CursorX) = LineInput(Filenum)
                RC(CursorX) = LineInput(Filenum)
                InTm(CursorX) = LineInput(Filenum)

                ' The reader must use the same MaxComposite as the writer. Every composite row is
                ' read, including empty ones, so the block length is fixed.
                For idx = 1 To MaxComposite
                    CompDesc(CursorX, idx) = LineInput(Filenum)
                    CompA(CursorX, idx) = LineInput(Filenum)
                    CompRC(CursorX, idx) = LineInput(Filenum)
                Next

                Line1 = LineInput(Filenum) 'Moving Sheet heading
                TcMethod(CursorX) = LineInput(Filenum) ''moving sheet type

                ' There are three flow segments with twelve values each, in the same order the
                ' save writes them.
                For ColumnIndex = 1 To 3
                    SheetNv(CursorX, ColumnIndex) = LineInput(Filenum)
                    SheetFl(CursorX, ColumnIndex) = LineInput(Filenum)
                    SheetPrecip(CursorX, ColumnIndex) = LineInput(Filenum)
                    SheetSlope(CursorX, ColumnIndex) = LineInput(Filenum)
                    ShallowFl(CursorX, ColumnIndex) = LineInput(Filenum)
                    ShallowSlope(CursorX, ColumnIndex) = LineInput(Filenum)
                    ShallowSurface(CursorX, ColumnIndex) = LineInput(Filenum)
                    ChannelArea(CursorX, ColumnIndex) = LineInput(Filenum)
                    ChannelWp(CursorX, ColumnIndex) = LineInput(Filenum)
                    ChannelSlope(CursorX, ColumnIndex) = LineInput(Filenum)
                    ChannelNv(CursorX, ColumnIndex) = LineInput(Filenum)
                    ChannelFl(CursorX, ColumnIndex) = LineInput(Filenum)
                Next

                ' Inlet marker. The Inltype read next is also used later to decide which lines
                ' have weir values.
                Line1 = LineInput(Filenum) ''inlet data

                Inltype(CursorX) = LineInput(Filenum)
                DnInl(CursorX) = LineInput(Filenum)
                InL(CursorX) = LineInput(Filenum)
                InTh(CursorX) = LineInput(Filenum)
                GArea(CursorX) = LineInput(Filenum)
                GtW(CursorX) = LineInput(Filenum)
                GtL(CursorX) = LineInput(Filenum)
                InlCap(CursorX) = LineInput(Filenum)
                InGw(CursorX) = LineInput(Filenum)
                InGs(CursorX) = LineInput(Filenum)
                InSw(CursorX) = LineInput(Filenum)
                InSx(CursorX) = LineInput(Filenum)
                InlSag(CursorX) = LineInput(Filenum)
                InLid(CursorX) = LineInput(Filenum)
                DepInl(CursorX) = LineInput(Filenum)
                GutterNv(CursorX) = LineInput(Filenum)
            Next CursorX

            '' labels ---------------------------------------------------------

            Line1 = LineInput(Filenum)

            ' LbIndex is the number of user label blocks to read. Each block has six lines: X, Y,
            ' text, font name, size and colour.
            LbIndex = LineInput(Filenum)

            Dim mySolidColorBrush As Object

            For idx = 1 To LbIndex

                MyLabel(idx).X = LineInput(Filenum)
                MyLabel(idx).Y = LineInput(Filenum)
                MyLabel(idx).Text = LineInput(Filenum)

                'Font Face
                SelectedFontName = LineInput(Filenum)
                ' The font is rebuilt from the family name text that the save wrote with
                ' FName.ToString().
                MyLabel(idx).FName = New FontFamily(SelectedFontName)

                'Font Size
                MyLabel(idx).FSize = LineInput(Filenum)

                'Font Color 
                SelectedFontColor = LineInput(Filenum)

                ' The save wrote the brush's ToString, which for a SolidColorBrush is a colour
                ' string such as "#FF000000". ColorConverter parses that string back into a Color
                ' for the new brush.
                mySolidColorBrush = New SolidColorBrush(CType(ColorConverter.ConvertFromString(SelectedFontColor), Color))
                MyLabel(idx).FColor = mySolidColorBrush
            Next idx


            ''IDF ----------------------------------------------------------

            Line1 = LineInput(Filenum)
            IdfFilename = LineInput(Filenum)        'IDF 2014
            IDFFilePath = LineInput(Filenum)        'IDF 2014
            IDFDevMethod = LineInput(Filenum)       'IDF 2014
            IdfType = LineInput(Filenum)
            IDFChartTitle = LineInput(Filenum)        'IDF 2014

            ' Two equation heading lines come before the coefficient rows and are skipped.
            Line1 = LineInput(Filenum)
            Line1 = LineInput(Filenum)
            ' The number of rows is not stored in the file. It comes from the current CurveCount,
            ' which must match the value used when the file was saved.
            For CursorX = 1 To CurveCount
                Line1 = LineInput(Filenum)
                ' Each row holds five comma-separated values, A, B, D, E and F. For example,
                ' "60,10,0.8,0,0" gives Coefficients 60, CoeffB 10, CoeffD 0.8, and CoeffE and
                ' CoeffF 0. Val reads each number from the start of its piece.
                Dim pieces() As String = Line1.Split(CChar(","))
                Coefficients(CursorX) = CSng(Val(pieces(0)))
                CoeffB(CursorX) = CSng(Val(pieces(1)))
                CoeffD(CursorX) = CSng(Val(pieces(2)))
                CoeffE(CursorX) = CSng(Val(pieces(3)))
                CoeffF(CursorX) = CSng(Val(pieces(4)))
            Next CursorX

            ' The "Intermediate Intensity Values" heading is skipped. Each row after it holds the
            ' 5, 15, 30 and 60 minute intensities.
            Line1 = LineInput(Filenum)
            For CursorX = 1 To CurveCount
                Line1 = LineInput(Filenum)
                Dim pieces() As String = Line1.Split(CChar(","))
                Min5(CursorX) = CSng(Val(pieces(0)))
                Min15(CursorX) = CSng(Val(pieces(1)))
                Min30(CursorX) = CSng(Val(pieces(2)))
                Min60(CursorX) = CSng(Val(pieces(3)))
            Next CursorX

            ''DXF --------------------------------------------------
            DXFBackOn = LineInput(Filenum)
            DXFFilename = LineInput(Filenum)        'DXF 1.9.60
            DXFFilePath = LineInput(Filenum)

            ' More stays True up to the extents check near the end of the method, so
            ' DrawingExtents is called there.
            More = True
            ' The plan extents follow the DXF file path. When the file ends before them, xMin to
            ' yMax keep their current values.
            If Not EOF(Filenum) Then
                xMin = LineInput(Filenum)
                xMax = LineInput(Filenum)
                yMin = LineInput(Filenum)
                yMax = LineInput(Filenum)
            End If

            ' The "Image Maps" block holds the background flag, the bitmap name and path, and the
            ' map extents. Those extents are applied only when the bitmap background is set up
            ' after the file is closed.
            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)
                BackMapOn = LineInput(Filenum)
                BGImageFilename = LineInput(Filenum)
                BGImageFilePath = LineInput(Filenum)
                MapxMin = LineInput(Filenum)
                MapxMax = LineInput(Filenum)
                MapyMin = LineInput(Filenum)
                MapyMax = LineInput(Filenum)
            End If

            ' The label positions come as four values for each line: the inlet id X and Y, then
            ' the line id X and Y.
            If Not EOF(Filenum) Then
                '' labels ---------------------------------------------------------

                Line1 = LineInput(Filenum)

                For idx = 1 To LastLineNo
                    InId(idx).X = LineInput(Filenum)
                    InId(idx).Y = LineInput(Filenum)

                    LnId(idx).X = LineInput(Filenum)
                    LnId(idx).Y = LineInput(Filenum)
                Next idx
            End If

            '' labels ---------------------------------------------------------
            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)

                ' There is one runoff id per line, read in line order.
                For idx = 1 To LastLineNo
                    RnId(idx) = LineInput(Filenum)
                Next idx
            End If

            'Crossing Exist, ID and Coordinates
            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)
                Crossing.Exist = LineInput(Filenum)
                Crossing.Id = LineInput(Filenum)

                Crossing.X1 = LineInput(Filenum)
                Crossing.Y1 = LineInput(Filenum)
                Crossing.Z1 = LineInput(Filenum)

                Crossing.X2 = LineInput(Filenum)
                Crossing.Y2 = LineInput(Filenum)
                Crossing.Z2 = LineInput(Filenum)
                Crossing.Shape = LineInput(Filenum)
                Crossing.Wid = LineInput(Filenum)
                Crossing.Ht = LineInput(Filenum)

                ' The crossing line on the plan is shown or hidden to match the Exist flag that
                ' was just loaded.
                If Crossing.Exist Then CrossLine.Visibility = Visibility.Visible Else CrossLine.Visibility = Visibility.Hidden
            End If

            ' DivExist is cleared before reading, so it ends True only if this file has a
            ' diversion.
            DivExist = False
            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)
                For idx = 1 To LastLineNo
                    IsDiversion(idx) = CBool(LineInput(Filenum))
                    DivMateLine(idx) = CInt(LineInput(Filenum))
                    If IsDiversion(idx) And DivMateLine(idx) > idx Then DivExist = True
                Next idx
            End If

            'Pipe Surface Color
            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)
                ' idx is reused here as the pipe colour code, with 0 for concrete, 1 for metal and
                ' 2 for HDPE. Any other value falls back to the concrete brushes.
                idx = CInt(LineInput(Filenum))
                ' ImLoading is True only while the material radio buttons are set from the file.
                ImLoading = True
                Select Case idx
                    Case 0
                        RadConcrete.IsChecked = True
                        LineBrush = ConcreteBrush
                        LineBrushArchProf = ConcreteBrushArch
                        NewLineColor.Color = DarkColorGS1.Color
                    Case 1
                        RadMetal.IsChecked = True
                        LineBrush = MetalBrush
                        LineBrushArchProf = MetalBrushArch
                        NewLineColor.Color = MetalDarkColor1.Color
                    Case 2
                        RadHDPE.IsChecked = True
                        LineBrush = HDPEBrush
                        LineBrushArchProf = HDPEBrushArch
                        NewLineColor.Color = HDPEDarkColor1.Color
                    Case Else
                        RadConcrete.IsChecked = True
                        LineBrush = ConcreteBrush
                        LineBrushArchProf = ConcreteBrushArch
                        NewLineColor.Color = DarkColorGS1.Color
                End Select
                ImLoading = False

                Line1 = LineInput(Filenum)
                SurfaceON = CBool(LineInput(Filenum))
                ' The proposed surface is read only when the heading begins with "TIN" and the
                ' flag is True. When the flag is False, the save wrote nothing more for this
                ' section.
                If Line1.StartsWith("TIN") And SurfaceON Then
                    SurfName = LineInput(Filenum)
                    Line1 = LineInput(Filenum)
                    xMin3d = CDbl(LineInput(Filenum))
                    yMin3d = CDbl(LineInput(Filenum))
                    xMax3d = CDbl(LineInput(Filenum))
                    yMax3d = CDbl(LineInput(Filenum))

                    Line1 = LineInput(Filenum)

                    Dim SurPts As Integer = 0
                    Dim SurOrder As Integer = 0

                    SurPts = CInt(LineInput(Filenum))
                    ' ReDim gives indices 0 to SurPts, and points fill slots 1 to SurPts, matching
                    ' the save, which starts at index 1.
                    ReDim TINary3d(SurPts)

                    For idx = 1 To SurPts
                        Line1 = LineInput(Filenum)
                        ' A point line is "id X Y Z" separated by spaces, for example "1 100.5 200
                        ' 35.2". The id in pieces(0) is skipped, and X, Y and Z come from pieces 1
                        ' to 3.
                        Dim pieces() As String = Line1.Split(CChar(" "))
                        TINary3d(idx).X = Val(pieces(1))
                        TINary3d(idx).Y = Val(pieces(2))
                        TINary3d(idx).Z = Val(pieces(3))
                    Next idx

                    Line1 = LineInput(Filenum)
                    SurOrder = CInt(LineInput(Filenum))
                    ReDim TINOrder(SurOrder)

                    For idx = 1 To SurOrder
                        Line1 = LineInput(Filenum)
                        ' A face line holds three point ids separated by spaces, with no id of its
                        ' own, so it is read from pieces(0).
                        Dim pieces() As String = Line1.Split(CChar(" "))
                        TINOrder(idx).X = Val(pieces(0))
                        TINOrder(idx).Y = Val(pieces(1))
                        TINOrder(idx).Z = Val(pieces(2))
                    Next idx

                    Line1 = LineInput(Filenum)
                    ' For each line, a "Line No" heading is followed by station and elevation
                    ' pairs. The loop stops at "End", or after MaxGndPts + 1 pairs when the save
                    ' filled every slot and wrote no "End".
                    For idx = 1 To LastLineNo
                        Line1 = LineInput(Filenum)
                        For CursorX = 0 To MaxGndPts
                            Line1 = LineInput(Filenum)
                            If Line1 = "End" Then Exit For
                            Dim pieces() As String = Line1.Split(CChar(" "))
                            ProfileStations(idx, CursorX) = CSng(Val(pieces(0)))
                            ProfileElevations(idx, CursorX) = CSng(Val(pieces(1)))
                        Next
                    Next idx

                    Line1 = LineInput(Filenum)
                    ' The words Dark and Light both select combo index 1. Any other text is read
                    ' as a numeric index.
                    If Line1 = "Dark" Or Line1 = "Light" Then TINColorPcmb.SelectedIndex = 1 Else TINColorPcmb.SelectedIndex = Val(Line1)

                    Line1 = LineInput(Filenum)
                    If Line1 = "Visible" Then TINVisibility.IsChecked = True Else TINVisibility.IsChecked = False

                    SurfaceON = True
                    ' The surface colour is taken only after the combo index above has been set.
                    TINColorP = GetTINColorP()

                    TINSurfaceOptions.Visibility = Visibility.Visible
                    ZText.Visibility = Visibility.Visible

                    TINSurfaceName.Visibility = Visibility.Visible
                    TINSurfaceName.Text = "TIN Surface Prop: " & SurfName

                    ' DrawingExtentsTIN runs once the surface points and extents are in memory.
                    DrawingExtentsTIN()
                End If

                Line1 = LineInput(Filenum)
                ' When XMLBackOn is False, the save wrote only this flag, so nothing else is read
                ' for the block.
                XMLBackOn = LineInput(Filenum)
                If XMLBackOn Then
                    XMLMinX = LineInput(Filenum)
                    XMLMinY = LineInput(Filenum)
                    XMLMaxX = LineInput(Filenum)
                    XMLMaxY = LineInput(Filenum)

                    Line1 = LineInput(Filenum)
                    Dim XMLCount1 As Integer
                    XMLCount1 = CInt(LineInput(Filenum))

                    ' The first dimension holds the two end points, 1 and 2, and the second holds
                    ' the line elements, from 1 to XMLCount1.
                    ReDim XMLL(2, XMLCount1)

                    For CursorX = 1 To XMLCount1
                        XMLL(1, CursorX).X = LineInput(Filenum)
                        XMLL(1, CursorX).Y = LineInput(Filenum)
                        XMLL(2, CursorX).X = LineInput(Filenum)
                        XMLL(2, CursorX).Y = LineInput(Filenum)
                    Next

                    Line1 = LineInput(Filenum)
                    Dim XMLCount2 As Integer
                    XMLCount2 = CInt(LineInput(Filenum))

                    ' Each curve element has seven values, stored in rows 1 to 7 in the order they
                    ' were written.
                    ReDim XMLC(7, XMLCount2)

                    For CursorX = 1 To XMLCount2
                        XMLC(1, CursorX) = LineInput(Filenum)
                        XMLC(2, CursorX) = LineInput(Filenum)
                        XMLC(3, CursorX) = LineInput(Filenum)
                        XMLC(4, CursorX) = LineInput(Filenum)
                        XMLC(5, CursorX) = LineInput(Filenum)
                        XMLC(6, CursorX) = LineInput(Filenum)
                        XMLC(7, CursorX) = LineInput(Filenum)
                    Next
                End If
            End If

            ''project file 6 8 saved as well
            '' get the next value
            IDFIndex6 = 25
            ' These defaults, 25 and 100, stay in place when the file ends before the IDF index
            ' values.
            IDFIndex8 = 100
            If Not EOF(Filenum) Then
                IDFIndex6 = LineInput(Filenum)
                IDFIndex8 = LineInput(Filenum)
                ' RtnP is applied to the return period combo by SetReturnPdComboBox once the file
                ' is closed.
                RtnP = LineInput(Filenum)
            End If

            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)
                For idx = 1 To LastLineNo
                    ' There is one headwall inlet edge value per line, in line order.
                    InlEdge(idx) = LineInput(Filenum)
                Next idx
            End If
            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)
                For idx = 1 To LastLineNo
                    ' There is one outfall type per line, in line order.
                    OutFallType(idx) = LineInput(Filenum)
                Next idx
            End If

            'Page Setup profiles
            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)
                Dim ProfCount As Integer = 0
                Dim ProfLop As Integer = 0
                ' The block is the profile count, then for each profile its name, the number of
                ' selections, and that many line numbers. These fill SelSetSaved from slot 1
                ' upward.
                ProfCount = CInt(LineInput(Filenum))
                For idx = 1 To ProfCount
                    ProfName(idx) = LineInput(Filenum)
                    ProfLop = CInt(LineInput(Filenum))
                    For ColumnIndex = 1 To ProfLop
                        SelSetSaved(ColumnIndex, idx) = CInt(LineInput(Filenum))
                    Next
                Next

                ' The list control is set up only when at least one profile was read. The names
                ' are then added in file order.
                If ProfCount > 0 Then
                    Call SetupProfilesList()
                    For idx = 1 To ProfCount
                        SavedProfList.Items.Add(ProfName(idx))
                    Next
                End If
            End If

            'Existing Surface
            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)
                SurfaceONEx = CBool(LineInput(Filenum))
                ' The existing surface uses the same layout as the proposed surface above, with
                ' its own arrays.
                If Line1.StartsWith("TIN") And SurfaceONEx Then
                    SurfNameEx = LineInput(Filenum)
                    Line1 = LineInput(Filenum)
                    xMin3dEx = CDbl(LineInput(Filenum))
                    yMin3dEx = CDbl(LineInput(Filenum))
                    xMax3dEx = CDbl(LineInput(Filenum))
                    yMax3dEx = CDbl(LineInput(Filenum))

                    Line1 = LineInput(Filenum)
                    Dim SurPtsEx As Integer = 0
                    Dim SurOrderEx As Integer = 0

                    SurPtsEx = CInt(LineInput(Filenum))
                    ReDim TINary3dEx(SurPtsEx)

                    For idx = 1 To SurPtsEx
                        Line1 = LineInput(Filenum)
                        Dim Pieces() As String = Line1.Split(CChar(" "))
                        TINary3dEx(idx).X = Val(Pieces(1))
                        TINary3dEx(idx).Y = Val(Pieces(2))
                        TINary3dEx(idx).Z = Val(Pieces(3))
                    Next idx

                    Line1 = LineInput(Filenum)
                    SurOrderEx = CInt(LineInput(Filenum))
                    ReDim TINOrderEx(SurOrderEx)
                    For idx = 1 To SurOrderEx
                        Line1 = LineInput(Filenum)
                        Dim Pieces() As String = Line1.Split(CChar(" "))
                        TINOrderEx(idx).X = Val(Pieces(0))
                        TINOrderEx(idx).Y = Val(Pieces(1))
                        TINOrderEx(idx).Z = Val(Pieces(2))
                    Next idx

                    Line1 = LineInput(Filenum)
                    For idx = 1 To LastLineNo
                        Line1 = LineInput(Filenum)
                        For CursorX = 0 To MaxGndPts
                            Line1 = LineInput(Filenum)
                            If Line1 = "End" Then Exit For
                            Dim Pieces() As String = Line1.Split(CChar(" "))
                            ProfileStationsEx(idx, CursorX) = CSng(Val(Pieces(0)))
                            ProfileElevationsEx(idx, CursorX) = CSng(Val(Pieces(1)))
                        Next
                    Next idx

                    Line1 = LineInput(Filenum)
                    ' Unlike the proposed surface, the colour line here is always read as a
                    ' numeric index.
                    TINColorExcmb.SelectedIndex = Val(Line1)

                    Line1 = LineInput(Filenum)
                    If Line1 = "Visible" Then TINVisibilityEx.IsChecked = True Else TINVisibilityEx.IsChecked = False

                    SurfaceONEx = True
                    TINColorEx = GetTINColorEx()

                    TINSurfaceOptionsEx.Visibility = Visibility.Visible
                    ZTextEx.Visibility = Visibility.Visible
                    TINSurfaceNameEx.Visibility = Visibility.Visible
                    TINSurfaceNameEx.Text = "TIN Surface Exist: " & SurfNameEx

                    DrawingExtentsTIN()
                End If
            End If

            'UseAASHTO, SuppressJL and Comp Supercrit
            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)
                ' Each of the three flags comes after its own heading line.
                UseAASHTO = CBool(LineInput(Filenum))
                Line1 = LineInput(Filenum)
                SuppressJL = CBool(LineInput(Filenum))
                Line1 = LineInput(Filenum)
                ComputeSuper = CBool(LineInput(Filenum))

                'Weir Statuses
                Line1 = LineInput(Filenum)

                ' Weir values exist only for lines whose Inltype, loaded earlier in this method,
                ' is 7. The file has no count for this block, so the inlet types decide how many
                ' lines are read.
                For idx = 1 To LastLineNo
                    If Inltype(idx) = 7 Then
                        WeirOvertop(idx) = LineInput(Filenum)
                        WeirElev(idx) = LineInput(Filenum)
                        WeirLen(idx) = LineInput(Filenum)
                    End If
                Next idx
            End If

            If Not EOF(Filenum) Then
                Line1 = LineInput(Filenum)
                For ColumnIndex = 1 To LastLineNo
                    ' Skips the zero-padded heading for each line, such as "Line No 007".
                    Line1 = LineInput(Filenum)
                    ' The point count is kept within 0 to MaxDAPts and stored in slot 0 X, as the
                    ' save expects. For example, a count of -3 becomes 0, so no points are read
                    ' for that line.
                    CursorX = LineInput(Filenum)
                    If CursorX < 0 Then CursorX = 0
                    If CursorX > MaxDAPts Then CursorX = MaxDAPts

                    DrainArea(ColumnIndex, 0).X = CursorX

                    For idx = 1 To CursorX
                        DrainArea(ColumnIndex, idx).X = LineInput(Filenum)
                        DrainArea(ColumnIndex, idx).Y = LineInput(Filenum)
                    Next
                Next
            End If

            FileClose(Filenum)

            ' RtnP and the IDF indices have been loaded by this point.
            SetReturnPdComboBox()

            'Background if exists
            If DXFBackOn And Not DXFFilename = "" And Not DXFFilePath = "" And IO.File.Exists(DXFFilePath) Then
                PreDXFBack()
            ElseIf DXFBackOn Then
                DXFBackOn = False
                BackMapOn = False
            End If

            Try
                ' The bitmap background is used only when neither DXF nor LandXML is active. It
                ' takes the saved map extents as the plan extents. If the image fails to load, a
                ' message is shown and loading continues.
                If BackMapOn And Not DXFBackOn And Not XMLBackOn And IO.File.Exists(BGImageFilePath) Then
                    BackMapBrush.ImageSource = New BitmapImage(
                        New Uri(BGImageFilePath, UriKind.Absolute))
                    BackMapBrush.Stretch = Stretch.UniformToFill
                    BackMapBrush.AlignmentX = AlignmentX.Left
                    BackMapBrush.AlignmentY = AlignmentY.Bottom
                    Canvas1.Background = BackMapBrush
                    xMin = MapxMin
                    xMax = MapxMax
                    yMin = MapyMin
                    yMax = MapyMax
                    ControlPtIndex = 2
                End If
            Catch
                Msg = "Could not open " & BGImageFilePath
                MessageBox.Show(Msg, "Open Project File", MessageBoxButton.OK, MessageBoxImage.Information)
            End Try

            ' The extents are treated as unusable when the width or height is zero or negative.
            If xMax <= xMin Or yMax <= yMin Then More = True
            If More Or DXFBackOn Or XMLBackOn Then DrawingExtents() Else More = False

            ' UpdateMRF runs only after the file has been read without an exception.
            Call UpdateMRF()

            ChkSuperCrit.IsChecked = ComputeSuper

            'AASHTO
            BtnResultsHGLAASHTO.Visibility = Visibility.Collapsed
            SepAASHTO.Visibility = Visibility.Collapsed

            ' The HEC-22 and AASHTO radio buttons and the AASHTO results button follow the loaded
            ' UseAASHTO flag.
            If UseAASHTO = True Then
                Hec22Radio.IsChecked = False
                RadAASHTO.IsChecked = True

                SepAASHTO.Visibility = Visibility.Visible
                BtnResultsHGLAASHTO.Visibility = Visibility.Visible
            Else
                Hec22Radio.IsChecked = True
                RadAASHTO.IsChecked = False

                SepAASHTO.Visibility = Visibility.Collapsed
                BtnResultsHGLAASHTO.Visibility = Visibility.Collapsed
            End If

            RadSuppressJL.IsChecked = SuppressJL

        Catch ex As Exception
            ' Any read or conversion error, such as a missing line or a value that is not a
            ' number, ends loading here. The title and file name are then cleared.
            Mouse.OverrideCursor = Nothing
            MsgBox(ex.Message)
            ProjTitle = ""
            SwsFilename = ""
        Finally
            ' Finally closes the file on every path, including the early returns above.
            FileClose(Filenum)
        End Try
        ' This also runs after the Catch. It is skipped only by the early returns, which clear the
        ' flag themselves.
        INeedSaved.ProjectFile = False
        Mouse.OverrideCursor = Nothing
    End Sub

End Class
