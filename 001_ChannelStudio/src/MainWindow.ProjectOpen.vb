' Loads a saved project from the sequential text file at CSFilePath into the window's shared model
' arrays and controls, then rebuilds the plan view. OpenProjectFile reads the file strictly by
' position with LineInput. Fixed sections come first: settings, reaches, cross sections with any
' bridge, culvert or weir data, labels and background maps. Optional trailing sections follow and
' are read only while lines remain. After the file is closed it attaches a DXF or raster
' background, corrects the drawing extents, derives RInc, clamps slider settings and clears
' editing state before redrawing.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Every block in the file starts with a header line that is read into PIn and discarded, so
    ''' the reads must stay in exactly the order the writer emits them; one missing or extra line
    ''' shifts every later value. Values are converted implicitly from the line text, so a malformed
    ''' number or Boolean throws and lands in the outer Catch.
    ''' </summary>
    Public Sub OpenProjectFile() 'Opens a Channel Studio Project.
        Dim FileNum, RchCnt As Integer
        Dim PIn As String
        Dim SecXY() As String
        Dim IMetric As Boolean = GoMetric
        Dim RasterMapExists As Boolean
        Dim LoadFailed As Boolean = False

        Try

            ' FreeFile supplies an unused file number; the Finally block closes it however the
            ' method leaves, including the early unit-mismatch exit.
            FileNum = FreeFile()
            FileOpen(FileNum, CSFilePath, OpenMode.Input)
            ' The first line is a file header and is only skipped.
            PIn = LineInput(FileNum)
            ProjTitle = LineInput(FileNum)
            ' The units flag is parsed from text such as True or False. A project saved in the
            ' other unit system is refused before any model data is read, so only the title and
            ' file name are cleared.
            IMetric = LineInput(FileNum)
            If IMetric <> GoMetric Then
                Msg = "The system units of this file do not match the current Project Settings."
                Msg &= vbCr & "Please reset the units before opening."
                MessageBox.Show(Msg, "Incompatible Units", System.Windows.MessageBoxButton.OK, MessageBoxImage.Stop)
                FileClose(FileNum)
                ProjTitle = ""
                CSFilename = ""
                SetWindowTitle()
                Exit Sub
            End If

            ' The wait cursor is set only after the units check passes; both the Catch and the
            ' code after the Try reset it to Nothing.
            Mouse.OverrideCursor = Cursors.Wait
            GoMetric = IMetric

            ProfName(1) = LineInput(FileNum)
            ProfName(2) = LineInput(FileNum)

            ProfName(3) = LineInput(FileNum)

            ' Two lines here are read and ignored.
            PIn = LineInput(FileNum)
            PIn = LineInput(FileNum)

            ChThickness = LineInput(FileNum)

            OverBThickness = LineInput(FileNum)

            SecLen = LineInput(FileNum)

            SecCirRad = LineInput(FileNum)

            ' TotRch fixes how many reach records follow; each record is a header line plus 13
            ' values, stored from index 1.
            TotRch = LineInput(FileNum)

            For X = 1 To TotRch
                PIn = LineInput(FileNum)
                XcrdR(X) = LineInput(FileNum)
                YcrdR(X) = LineInput(FileNum)
                XcrdRD(X) = LineInput(FileNum)
                YcrdRD(X) = LineInput(FileNum)
                XCrdRPI(X) = LineInput(FileNum)
                YCrdRPI(X) = LineInput(FileNum)
                BearingR(X) = LineInput(FileNum)
                BearingRPt(X) = LineInput(FileNum)
                AngR(X) = LineInput(FileNum)
                AngRPt(X) = LineInput(FileNum)
                Rlc(X) = LineInput(FileNum)
                ChRlc(X) = LineInput(FileNum)
                DnsRn(X) = LineInput(FileNum)
            Next

            PIn = LineInput(FileNum)
            ' TotSec counts the section records that follow. Each has a fixed block of values, a
            ' variable point list and, depending on SectionType, an extra structure block.
            TotSec = LineInput(FileNum)
            StartHG = LineInput(FileNum)

            KnownEl(1) = LineInput(FileNum)
            KnownEl(2) = LineInput(FileNum)
            KnownEl(3) = LineInput(FileNum)

            For X = 1 To TotSec
                PIn = LineInput(FileNum)
                RiverSta(X) = LineInput(FileNum)
                XcrdST(X) = LineInput(FileNum)
                YcrdST(X) = LineInput(FileNum)
                XcrdSCL(X) = LineInput(FileNum)
                YcrdSCL(X) = LineInput(FileNum)
                XcrdSB(X) = LineInput(FileNum)
                YcrdSB(X) = LineInput(FileNum)
                XcrdSC(X) = LineInput(FileNum)
                YcrdSC(X) = LineInput(FileNum)
                SecId(X) = LineInput(FileNum)
                SectionType(X) = LineInput(FileNum)
                ChType(X) = LineInput(FileNum)
                CLSta(X) = LineInput(FileNum)
                ChBWidth(X) = LineInput(FileNum)
                SideSlopeL(X) = LineInput(FileNum)
                SideSlopeR(X) = LineInput(FileNum)
                ChDepth(X) = LineInput(FileNum)
                ChInvEl(X) = LineInput(FileNum)
                NvLOB(X) = LineInput(FileNum)
                NvCh(X) = LineInput(FileNum)
                NvROB(X) = LineInput(FileNum)
                RlLOB(X) = LineInput(FileNum)
                RlCh(X) = LineInput(FileNum)
                RlROB(X) = LineInput(FileNum)
                BStaL(X) = LineInput(FileNum)
                BStaR(X) = LineInput(FileNum)
                CContr(X) = LineInput(FileNum)
                CExp(X) = LineInput(FileNum)
                ' Ineffective-flow stations are stored as pairs: indexes 0 and 1 hold the two
                ' left-side values, then the same two for the right side.
                StaInEffL(0, X) = LineInput(FileNum)
                StaInEffL(1, X) = LineInput(FileNum)
                StaInEffR(0, X) = LineInput(FileNum)
                StaInEffR(1, X) = LineInput(FileNum)
                PIn = LineInput(FileNum)
                ' RchCnt holds the number of station-elevation point lines that follow for this
                ' section.
                RchCnt = LineInput(FileNum)

                For Y = 1 To RchCnt
                    PIn = LineInput(FileNum)
                    ' Each point line is a station and an elevation separated by a comma. Val
                    ' turns unreadable text into 0 instead of failing, but a line without a comma
                    ' leaves SecXY(1) out of range and aborts the load. For example, 125.5,98.2
                    ' stores 125.5 in StaEl(Y, 0, X) and 98.2 in StaEl(Y, 1, X).
                    SecXY = PIn.Split(Chr(44))
                    StaEl(Y, 0, X) = Val(SecXY(0))
                    StaEl(Y, 1, X) = Val(SecXY(1))

                Next

                ' SectionType chooses which structure block, if any, follows; a section whose type
                ' is not Bridge, Culvert or Weir has none in the file.
                If SectionType(X) = "Bridge" Then
                    PIn = LineInput(FileNum)
                    BrWid(X) = LineInput(FileNum)
                    HCrdEl(X) = LineInput(FileNum)
                    LCrdEl(X) = LineInput(FileNum)
                    StaAbL(X) = LineInput(FileNum)
                    StaAbR(X) = LineInput(FileNum)
                    AbutSl(X) = LineInput(FileNum)


                    ' Bridges always store MaxPiers station/width pairs, so the layout only lines
                    ' up if MaxPiers equals the value used when the file was written.
                    For Y = 1 To MaxPiers
                        PierStaWid(Y, 0, X) = LineInput(FileNum)
                        PierStaWid(Y, 1, X) = LineInput(FileNum)

                    Next
                End If

                If SectionType(X) = "Culvert" Then
                    PIn = LineInput(FileNum)
                    ' Culverts and weirs keep their width and high chord in the same BrWid and
                    ' HCrdEl arrays that bridges use.
                    BrWid(X) = LineInput(FileNum)
                    HCrdEl(X) = LineInput(FileNum)
                    InvD(X) = LineInput(FileNum)
                    InvU(X) = LineInput(FileNum)
                    SLInv(X) = LineInput(FileNum)
                    PRise(X) = LineInput(FileNum)
                    PSpan(X) = LineInput(FileNum)
                    CuShape(X) = LineInput(FileNum)
                    Nb(X) = LineInput(FileNum)
                    CulvMat(X) = LineInput(FileNum)
                    InlEdge(X) = LineInput(FileNum)
                    CLStaCulv(X) = LineInput(FileNum)
                End If

                If SectionType(X) = "Weir" Then
                    PIn = LineInput(FileNum)
                    BrWid(X) = LineInput(FileNum)
                    HCrdEl(X) = LineInput(FileNum)
                End If

                PIn = LineInput(FileNum)
                ' Every section ends with a header line and three flow values, stored in ChFlow at
                ' indexes 1 to 3.
                For Y = 1 To 3
                    ChFlow(Y, X) = LineInput(FileNum)
                Next
            Next


            PIn = LineInput(FileNum)
            FrSlMethod = LineInput(FileNum)
            PIn = LineInput(FileNum)
            ' The check box states are assigned straight from text, so these lines must read as
            ' Boolean values.
            CheckSuperCrit.IsChecked = LineInput(FileNum)
            CheckIneff.IsChecked = LineInput(FileNum)


            PIn = LineInput(FileNum)
            ' Read in label info
            LbIndex = LineInput(FileNum)

            ' Each label record is six lines: X, Y, text, font family name, font size and a color
            ' string that ColorConverter parses, such as #FF000000 or a named color. An unparsable
            ' color throws and ends the load. SelectedFontName and SelectedFontColor are left
            ' holding the last label's values.
            For L = 1 To LbIndex
                MyLabel(L).X = LineInput(FileNum)
                MyLabel(L).Y = LineInput(FileNum)
                MyLabel(L).Text = LineInput(FileNum)
                SelectedFontName = LineInput(FileNum)
                MyLabel(L).FName = New System.Windows.Media.FontFamily(SelectedFontName)
                MyLabel(L).FSize = LineInput(FileNum)
                SelectedFontColor = LineInput(FileNum)
                MyLabel(L).FColor = New SolidColorBrush(ColorConverter.ConvertFromString(SelectedFontColor))
            Next

            PIn = LineInput(FileNum)
            PIn = LineInput(FileNum)
            ' DXF background settings followed by the plan extents; these extents may later be
            ' replaced by the raster map extents or reset by DrawingExtents.
            DXFBackOn = LineInput(FileNum)
            DXFFilename = LineInput(FileNum)
            DXFFilePath = LineInput(FileNum)
            RasterMapExists = True
            xMin = LineInput(FileNum)
            xMax = LineInput(FileNum)
            yMin = LineInput(FileNum)
            yMax = LineInput(FileNum)
            RasterMapExists = False

            PIn = LineInput(FileNum)
            ' Raster background settings; its extents stay in MapxMin to MapyMax and are copied
            ' into the plan extents only if the image loads.
            BackMapOn = LineInput(FileNum)
            BGImageFilename = LineInput(FileNum)
            BGImageFilePath = LineInput(FileNum)
            MapxMin = LineInput(FileNum)
            MapxMax = LineInput(FileNum)
            MapyMin = LineInput(FileNum)
            MapyMax = LineInput(FileNum)

            ' Each remaining section is optional and read only when the file has more lines. A
            ' shorter file still opens, and these values keep whatever they held before the call.
            If Not EOF(FileNum) Then
                PIn = LineInput(FileNum)
                For X = 1 To TotRch
                    ReachId(X) = LineInput(FileNum)
                Next
                PIn = LineInput(FileNum)

                For X = 1 To TotSec
                    PIn = LineInput(FileNum)
                    ' Per section, a header line then the left and right ineffective-flow values.
                    InEffLB(X) = LineInput(FileNum)
                    InEffRB(X) = LineInput(FileNum)
                Next
            End If

            If Not EOF(FileNum) Then
                PIn = LineInput(FileNum)
                For X = 1 To TotSec
                    ' Scour inputs are three values per section, with no per-section header.
                    ScourD50(X) = LineInput(FileNum)
                    ScourPierShp(X) = LineInput(FileNum)
                    ScourAbutShp(X) = LineInput(FileNum)
                Next
            End If

            If Not EOF(FileNum) Then
                PIn = LineInput(FileNum)
                ' The TIN block is present only when this header starts with TIN and SurfaceON
                ' reads True; otherwise the next line is read as the XML background header.
                SurfaceON = LineInput(FileNum)
                If PIn.StartsWith("TIN") And SurfaceON = True Then
                    SurfName = LineInput(FileNum)
                    PIn = LineInput(FileNum)   'This is Extent line.
                    ' Surface extents are stored in the order xMin, yMin, xMax, yMax, unlike the
                    ' plan extents read earlier.
                    xMin3DS = LineInput(FileNum)
                    yMin3DS = LineInput(FileNum)
                    xMax3DS = LineInput(FileNum)
                    yMax3DS = LineInput(FileNum)
                    PIn = LineInput(FileNum)   'This is #points line.
                    Dim ntp As Integer = 0
                    Dim notIntervals As Integer = 0
                    ntp = LineInput(FileNum)
                    ' Arrays are sized to the count so indexes 1 to ntp are filled and element 0
                    ' stays unused.
                    ReDim TINary3d(ntp)
                    For L = 1 To ntp
                        PIn = LineInput(FileNum)
                        ' Point lines are space separated; field 0 is skipped and fields 1 to 3
                        ' hold X, Y and Z. For example, 7 1000.0 2000.0 55.3 gives X 1000, Y 2000,
                        ' Z 55.3. Repeated spaces create empty fields and shift the columns.
                        Dim PtCoord() As String = PIn.Split(Chr(32))
                        TINary3d(L).X = Val(PtCoord(1))
                        TINary3d(L).Y = Val(PtCoord(2))
                        TINary3d(L).Z = Val(PtCoord(3))
                    Next
                    PIn = LineInput(FileNum)   'This is #TINs line.
                    notIntervals = LineInput(FileNum)
                    ReDim TINOrder(notIntervals)
                    For L = 1 To notIntervals
                        PIn = LineInput(FileNum)
                        ' Each triangle line gives three numbers from fields 0 to 2, kept in the
                        ' X, Y and Z members of TINOrder.
                        Dim PtNums() As String = PIn.Split(Chr(32))
                        TINOrder(L).X = Val(PtNums(0))
                        TINOrder(L).Y = Val(PtNums(1))
                        TINOrder(L).Z = Val(PtNums(2))
                    Next
                    PIn = LineInput(FileNum)   'This is Dark/Light line.
                    ' Any text other than Dark selects light shading, and below, any text other
                    ' than Visible unchecks visibility.
                    If PIn = "Dark" Then
                        TINDark.IsChecked = True
                    Else
                        TINLight.IsChecked = True
                    End If
                    PIn = LineInput(FileNum)   'This is Visibility line.
                    If PIn = "Visible" Then
                        TINVisibility.IsChecked = True
                    Else
                        TINVisibility.IsChecked = False
                    End If
                    ' Once the surface is read, its option controls and name are shown and the
                    ' surface button's tooltip offers removal before DrawingExtentsTIN runs.
                    SurfaceON = True
                    ButSurface.ToolTip = "Remove Existing TIN Surface"
                    TINSurfaceOptions.Visibility = Visibility.Visible
                    ZText.Visibility = Visibility.Visible
                    TINSurfaceName.Visibility = Visibility.Visible
                    TINSurfaceName.Text = "TIN Surface: " & SurfName
                    DrawingExtentsTIN()
                End If
                PIn = LineInput(FileNum)
                ' The XML background block is read whenever this optional section exists, even
                ' without a TIN; its geometry follows only when XMLBackOn is True.
                XMLBackOn = LineInput(FileNum)
                If XMLBackOn Then
                    XMLMinX = LineInput(FileNum)
                    XMLMinY = LineInput(FileNum)
                    XMLMaxX = LineInput(FileNum)
                    XMLMaxY = LineInput(FileNum)


                    PIn = LineInput(FileNum)    'Line
                    Dim NumLLSegs As Integer = LineInput(FileNum)
                    ' XMLL keeps each segment's start point in row 1 and end point in row 2, four
                    ' lines per segment.
                    ReDim XMLL(2, NumLLSegs)
                    For X = 1 To NumLLSegs
                        XMLL(1, X).X = LineInput(FileNum)
                        XMLL(1, X).Y = LineInput(FileNum)
                        XMLL(2, X).X = LineInput(FileNum)
                        XMLL(2, X).Y = LineInput(FileNum)

                    Next
                    PIn = LineInput(FileNum)    'Circle
                    Dim NumCirs As Integer = LineInput(FileNum)
                    ' Each circle record is seven lines, stored in rows 1 to 7 of XMLC.
                    ReDim XMLC(7, NumCirs)
                    For X = 1 To NumCirs
                        XMLC(1, X) = LineInput(FileNum)
                        XMLC(2, X) = LineInput(FileNum)
                        XMLC(3, X) = LineInput(FileNum)
                        XMLC(4, X) = LineInput(FileNum)
                        XMLC(5, X) = LineInput(FileNum)
                        XMLC(6, X) = LineInput(FileNum)
                        XMLC(7, X) = LineInput(FileNum)
                    Next

                End If
            End If

            If Not EOF(FileNum) Then
                PIn = LineInput(FileNum)
                CheckAutoOverbank.IsChecked = LineInput(FileNum)
            End If

            ' The file is closed before backgrounds are loaded; the Finally block closes the same
            ' number again.
            FileClose(FileNum)

            ' A DXF background needs a name, a path and an existing file. If DXF is on but any of
            ' these is missing, both DXF and raster backgrounds are switched off, so the raster
            ' step below is skipped too.
            If DXFBackOn And DXFFilename <> "" And DXFFilePath <> "" And System.IO.File.Exists(DXFFilePath) = True Then
                PreDXFBack()
            ElseIf DXFBackOn = True Then
                DXFBackOn = False
                BackMapOn = False
            End If

            Try
                ' The raster image is used only while the DXF background is off. One image source
                ' is shared by Canvas1 and CanvasPl, and the map extents replace both sets of
                ' drawing extents.
                If BackMapOn = True And DXFBackOn = False And System.IO.File.Exists(BGImageFilePath) = True Then

                    ib.ImageSource = New BitmapImage(New Uri(BGImageFilePath, UriKind.RelativeOrAbsolute))
                    ib.Stretch = System.Windows.Media.Stretch.Uniform
                    Canvas1.Background = ib
                    xMin = MapxMin
                    xMax = MapxMax
                    yMin = MapyMin
                    yMax = MapyMax

                    ibp.ImageSource = ib.ImageSource
                    ibp.Stretch = System.Windows.Media.Stretch.Uniform
                    CanvasPl.Background = ibp
                    xMinP = MapxMin
                    xMaxP = MapxMax
                    yMinP = MapyMin
                    yMaxP = MapyMax
                    ControlPtIndex = 2
                End If

            Catch
                ' A failed image load only turns the raster background off; the rest of the
                ' project stays loaded.
                Msg = "Could not open " & BGImageFilePath
                MessageBox.Show(Msg, "Open Project File", System.Windows.MessageBoxButton.OK, MessageBoxImage.Asterisk)
                BackMapOn = False

            End Try


            ' Extents with zero or negative width or height, for example xMin = xMax = 0, cause
            ' DrawingExtents to be called to set new extents.
            If xMax <= xMin Or yMax <= yMin Then RasterMapExists = True 'Use this variable for DXF Extents too.
            If RasterMapExists = True Then
                DrawingExtents()
            Else
                RasterMapExists = False
            End If
            UpdateMRF()   'Update MRF to account for the new PIs.

        Catch ex As Exception

            ' On any read or conversion error the message is shown and CSFilename is cleared, but
            ' everything read before the error stays in the model.
            Mouse.OverrideCursor = Nothing
            MsgBox(ex.Message)
            LoadFailed = True
            CSFilename = ""

        Finally

            FileClose(FileNum)

        End Try

        ' The model just loaded matches the file on disk unless the read failed part way.
        INeedSaved = LoadFailed
        Mouse.OverrideCursor = Nothing

        ' RInc is StaInc divided by the summed ChRlc of all reaches; for example, reaches of 300
        ' and 700 with StaInc 50 give 50 / 1000 = 0.05. It is computed even after a failed load,
        ' from whatever TotRch and ChRlc hold.
        If TotRch > 0 Then
            Dim TotChLen As Single = 0.0
            For X = 1 To TotRch
                TotChLen += ChRlc(X)
            Next
            RInc = StaInc / TotChLen
        End If



        ' The reach tab and plan-view panels are shown whether or not the load succeeded.
        TabModel.IsSelected = True
        TabReaches.IsSelected = True
        PlanViewOptions.Visibility = Visibility.Visible
        GroupFont.Visibility = Visibility.Visible
        StaIncGroup.Visibility = Visibility.Visible
        ChannelWidth.Visibility = Visibility.Visible

        ' ImLoading is True only while the sliders are set. Each value is clamped into its
        ' slider's range first, because a WPF Slider coerces Value between Minimum and Maximum;
        ' clamping keeps the variable equal to what the slider shows. A saved SecLen above
        ' SliderSecLen.Maximum, for example, becomes that maximum.
        ImLoading = True
        'Set Max and Min values for sliders:
        If SecCirRad > SliderSecNo.Maximum Then
            SecCirRad = SliderSecNo.Maximum
        ElseIf SecCirRad < SliderSecNo.Minimum Then
            SecCirRad = SliderSecNo.Minimum
        End If
        SliderSecNo.Value = SecCirRad
        If OverBThickness > SliderChWid.Maximum Then
            OverBThickness = SliderChWid.Maximum
        ElseIf OverBThickness < SliderChWid.Minimum Then
            OverBThickness = SliderChWid.Minimum
        End If
        SliderChWid.Value = OverBThickness

        If SecLen > SliderSecLen.Maximum Then
            SecLen = SliderSecLen.Maximum
        ElseIf SecLen < SliderSecLen.Minimum Then
            SecLen = SliderSecLen.Minimum
        End If
        SliderSecLen.Value = SecLen


        ImLoading = False

        ' FrSlMethod values 0, 1 and 2 check the matching radio button; any other value leaves the
        ' radio buttons unchanged.
        Select Case FrSlMethod
            Case 0
                RadACEq.IsChecked = True
            Case 1
                RadAFSEq.IsChecked = True
            Case 2
                RadGMEq.IsChecked = True
        End Select


        SetWindowTitle()
        ' All editing and dragging modes are cleared so the loaded project starts in plain
        ' viewing. DrawingExtents runs again before the plan is redrawn, the flow grid is refilled
        ' and RchNo is reset to 0.
        ImAddingReach = False
        IsDragging = False
        IsPanning = False
        ImEditingReach = False
        ImEditingSection = False
        Canvas1.Cursor = Cursors.Arrow
        DrawingExtents()
        RefreshPlan()
        UpdateFlowInputGrid()
        RchNo = 0

    End Sub '(OpenProjectFile)

End Class
