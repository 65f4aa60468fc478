' Writes the whole project to a plain text file, one value per line, and handles the Save and Open
' menu commands. SaveProjectFileNew goes through project settings, storm data, every hydrograph
' slot, every pond slot, IDF coefficients, custom storms and some trailing per-pond values in a
' fixed order. The file carries no keys, so each value is known only by its position. The Save
' handler checks the registration setting, then either saves to the current path or hands off to
' SaveDialog. OpenHysDialog picks a .hys file, records its name and path in shared fields, loads
' it through OpenProjectFile and rebuilds the plan canvas, grids and charts from the loaded
' arrays.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports C1.WPF.FlexGrid
Imports RibbonControlsLibrary
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports Microsoft.Win32
Imports System.Windows.Media.Animation


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Writes the project to HysFilePath in a strict order, using each value's default ToString
    ''' form. Most sections repeat for fixed slot counts (MaxHyd, MaxPonds, MaxOutlets, Idf), so the
    ''' file's length depends on those limits as well as on which slots are in use. Adding, removing
    ''' or reordering a WriteLine shifts every later value, so any change here must be matched
    ''' wherever the file is read back.
    ''' </summary>
    Private Sub SaveProjectFileNew()

        ' Gstr and IStr only hold comma-joined rows of values just before each row is written.
        Dim Gstr As String = ""
        Dim IStr As String = ""

        ' The wait cursor is set before the Try, so every exit path, success or failure, can
        ' restore it.
        Mouse.OverrideCursor = Input.Cursors.Wait 'Mouse is Busy as Hourglass
        Try 'this Try is used, so that other process will resume even in error

            ' The False argument opens the file for overwrite rather than append, so this save
            ' replaces an existing project file. The Using block disposes the writer even when a
            ' write throws.
            Using outputFile As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(HysFilePath, False)
                ' The first line pairs a fixed marker with AppVersion, so the file records which
                ' build wrote it.
                outputFile.WriteLine("VeldaTix Project File " & AppVersion)

                'Project Data
                outputFile.WriteLine(ProjTitle)
                outputFile.WriteLine(ModelHasBeenModified)
                outputFile.WriteLine(PlanSlider.Value)
                outputFile.WriteLine(Dur)
                outputFile.WriteLine(GoMetric)
                outputFile.WriteLine(ShapeFactor)

                'Precipitation Data File
                outputFile.WriteLine("VeldaTix Precipitation Data")
                outputFile.WriteLine(PrecipFilename)
                outputFile.WriteLine(PrecipFilePath)
                ' Storm records cover 1 through NoStorms. Each writes three header values, then
                ' one ActiveP/Precip pair per IDF column, so this section holds NoStorms × (3 + 2
                ' × Idf) lines. With 20 storms and Idf = 8 that is 20 × 19 = 380 lines, and
                ' ActiveP is repeated once per storm.
                Dim prn As Integer = NoStorms
                ' Y and X are declared outside this method, so these loops reuse shared counters
                ' and leave them holding their last values after the save.
                Y = 1 'setup to include all
                While Y <= prn
                    outputFile.WriteLine(DistName(Y))
                    outputFile.WriteLine(StmDur(Y))
                    outputFile.WriteLine(ActiveStorm(Y))
                    Dim prn2 As Integer = Idf
                    X = 1
                    While X <= prn2
                        outputFile.WriteLine(ActiveP(X))
                        outputFile.WriteLine(Precip(Y, X))
                        X = X + 1
                    End While
                    Y = Y + 1
                End While

                ' Hydrograph Data
                outputFile.WriteLine("Hydrographs")
                ' Every slot from 1 to MaxHyd writes its header and its HydType line, whether or
                ' not the slot is used.
                For X = 1 To MaxHyd 'find active hydrographs
                    outputFile.WriteLine("Hydrograph No." + Format(X, "##0") + " =========================")
                    outputFile.WriteLine(HydType(X))
                    ' VB compares a Nothing string as equal to an empty one, so an empty HydType
                    ' also counts as unused, and the rest of the block is skipped.
                    If HydType(X) <> Nothing Then
                        outputFile.WriteLine(HydName(X))
                        outputFile.WriteLine(XCoord(X))
                        outputFile.WriteLine(YCoord(X))
                        outputFile.WriteLine(InflowA(X))
                        outputFile.WriteLine(InflowB(X))
                        outputFile.WriteLine("SCS Method =========================")
                        ' Four values are joined with commas onto one line, so this section is a
                        ' single line rather than four; a reader must split it back on commas.
                        IStr = AR(X).ToString & "," & BS(X).ToString & "," & Hyl(X).ToString & "," & CN(X).ToString
                        outputFile.WriteLine(IStr)
                        outputFile.WriteLine("Rational Method =========================")
                        outputFile.WriteLine(ALF(X))
                        outputFile.WriteLine(RLF(X))
                        ' The storm loops run 1 to Idf and write every storm, active or not, so
                        ' this block has a fixed four lines per storm.
                        For Y = 1 To Idf 'precip
                            outputFile.WriteLine(MRQT(X, Y))
                            outputFile.WriteLine(MRSDF(X, Y))
                            outputFile.WriteLine(MRStor(X, Y))
                            outputFile.WriteLine(Intens(X, Y))
                        Next
                        outputFile.WriteLine("Outputs =========================")
                        outputFile.WriteLine(TcMethod(X))
                        outputFile.WriteLine(Tc(X))
                        outputFile.WriteLine(Lag(X))
                        For Y = 1 To Idf
                            outputFile.WriteLine(Qpk(X, Y))
                            outputFile.WriteLine(Tpk(X, Y))
                            outputFile.WriteLine(Vol(X, Y))
                            ' Both entries of the last dimension, indices 0 and 1, are stored for
                            ' each storm, making five lines per storm in this loop.
                            outputFile.WriteLine(CenterOfMass(X, Y, 0))
                            outputFile.WriteLine(CenterOfMass(X, Y, 1))
                        Next

                        outputFile.WriteLine("Composite C/CN =========================")
                        ' Every composite row from 1 to MaxComposite is written, empty or not,
                        ' three lines each.
                        For Y = 1 To MaxComposite
                            outputFile.WriteLine(CompDesc(X, Y))
                            outputFile.WriteLine(CompA(X, Y))
                            outputFile.WriteLine(CompCN(X, Y))
                        Next

                        outputFile.WriteLine("TR55 Tc =========================")
                        ' Three rows are always written with thirteen values each, so this block
                        ' is a fixed 39 lines.
                        For Y = 1 To 3
                            outputFile.WriteLine(SheetDescr(X, Y))
                            outputFile.WriteLine(SheetNv(X, Y))
                            outputFile.WriteLine(SheetFl(X, Y))
                            outputFile.WriteLine(SheetPrecip(X, Y))
                            outputFile.WriteLine(SheetSlope(X, Y))
                            outputFile.WriteLine(ShallowFl(X, Y))
                            outputFile.WriteLine(ShallowSlope(X, Y))
                            outputFile.WriteLine(ShallowSurface(X, Y))
                            outputFile.WriteLine(ChannelArea(X, Y))
                            outputFile.WriteLine(ChannelWp(X, Y))
                            outputFile.WriteLine(ChannelSlope(X, Y))
                            outputFile.WriteLine(ChannelNv(X, Y))
                            outputFile.WriteLine(ChannelFl(X, Y))
                        Next

                        outputFile.WriteLine("Channel Reach =========================")
                        outputFile.WriteLine(ReachMethod(X))
                        outputFile.WriteLine(ReachX(X))
                        outputFile.WriteLine(ReachM(X))
                        outputFile.WriteLine(Cv(X))
                        outputFile.WriteLine(ReachType(X))
                        outputFile.WriteLine(Cl(X))
                        For Y = 1 To Idf
                            outputFile.WriteLine(AveVelocity(X, Y))
                            outputFile.WriteLine(Rcf(X, Y))
                        Next

                        outputFile.WriteLine("Pond Route =========================")
                        outputFile.WriteLine(Rn(X))
                        outputFile.WriteLine(StartElev(X))
                        For Y = 1 To Idf
                            outputFile.WriteLine(Mel(X, Y))
                            outputFile.WriteLine(Mstor(X, Y))
                            outputFile.WriteLine(MaxRiser(X, Y))
                        Next

                        outputFile.WriteLine("Interconnected =========================")
                        outputFile.WriteLine(LowerRn(X))
                        outputFile.WriteLine(PondConnect(X))
                        ' The interconnected series are written only when PondConnect is set, and
                        ' then only for active storms, so this block's length varies with both.
                        ' Each active storm writes three values, plus three per point for indices
                        ' 0 through Pts; with Pts = 100 that is 3 + 3 × 101 = 306 lines per active
                        ' storm.
                        If PondConnect(X) Then
                            For Y = 1 To Idf
                                If ActiveP(Y) Then
                                    outputFile.WriteLine(InMEL(X, Y))
                                    outputFile.WriteLine(InMSTOR(X, Y))
                                    outputFile.WriteLine(InQPK(X, Y))
                                    For i = 0 To Pts
                                        outputFile.WriteLine(HExfil(i, Y))
                                        outputFile.WriteLine(InH(i, X, Y))
                                        outputFile.WriteLine(IEvT(i, X, Y))
                                    Next
                                End If
                            Next
                        End If

                        outputFile.WriteLine("Diversion =========================")
                        outputFile.WriteLine(DivertMethod(X))
                        outputFile.WriteLine(DivertQ(X))
                        outputFile.WriteLine(DivertRatio(X))
                        outputFile.WriteLine(DivertStruct(X))
                        outputFile.WriteLine(DivertVol(X))

                        ' Junction links are written only for the junction type, over indices 0
                        ' through MaxHyd, which gives MaxHyd + 1 lines.
                        If HydType(X) = "Junction" Then
                            outputFile.WriteLine("Junction =========================")
                            For i = 0 To MaxHyd
                                outputFile.WriteLine(ComboSel(X, i))
                            Next
                        End If
                        ' Each active storm gets a caption built from GetReturnPeriod, followed by
                        ' Pts + 1 ordinates (0 through Pts). Inactive storms write nothing, so the
                        ' number of these blocks equals the number of active storms.
                        For i = 1 To Idf 'Hydrographs
                            If ActiveP(i) Then
                                outputFile.WriteLine(GetReturnPeriod(i) & " - Year return period")
                                For Y = 0 To Pts
                                    outputFile.WriteLine(Hyd(Y, X, i))
                                Next
                            End If
                        Next

                    End If
                Next

                ' Pond slots follow the hydrograph pattern: every slot writes its header and its
                ' Rv line, and the remaining sections follow only when that value is non-empty.
                For X = 1 To MaxPonds
                    outputFile.WriteLine("Pond No." + Format(X, "#0") + " =========================")
                    outputFile.WriteLine(Rv(X))
                    If Rv(X) <> "" Then

                        outputFile.WriteLine("Estimated Storage =========================")
                        outputFile.WriteLine(EstStorInflow(X))
                        outputFile.WriteLine(EstStorTarget(X))
                        outputFile.WriteLine(CurrentTopOfPond(X)) 'xxx 8/24/20
                        ' Four values per storm, for storms 1 through Idf.
                        For Y = 1 To Idf
                            outputFile.WriteLine(QInflow(Y, X))
                            outputFile.WriteLine(QTarget(Y, X))
                            outputFile.WriteLine(StageTarget(Y, X))
                            outputFile.WriteLine(ReqStor(Y, X))
                        Next

                        outputFile.WriteLine("Pond Storage =========================")
                        outputFile.WriteLine(Ks(X))
                        outputFile.WriteLine(Ksb(X))
                        outputFile.WriteLine(Incf(X))
                        outputFile.WriteLine(Stel(X))
                        outputFile.WriteLine(Bw(X))
                        outputFile.WriteLine(Conic(X))

                        outputFile.WriteLine("UG Chambers =========================")
                        'New 4/14/2014
                        outputFile.WriteLine(UGInv(X))
                        outputFile.WriteLine(UGRise(X))
                        outputFile.WriteLine(UGShape(X))
                        outputFile.WriteLine(UGSpan(X))
                        outputFile.WriteLine(UGLength(X))
                        outputFile.WriteLine(Nb(X))
                        outputFile.WriteLine(UGSlope(X))
                        outputFile.WriteLine(Header(X))
                        outputFile.WriteLine(UGVoids(X))
                        outputFile.WriteLine(UGRows(X)) 'xxx 8/23/20 new
                        outputFile.WriteLine(UGEncasement(X))
                        outputFile.WriteLine(UGEncElev(X))
                        outputFile.WriteLine(UGEncWidth(X))
                        outputFile.WriteLine(UGEncHt(X))

                        outputFile.WriteLine("Trapezoid =========================")
                        outputFile.WriteLine(BtmBtmElev(X))
                        outputFile.WriteLine(BtmLength(X))
                        outputFile.WriteLine(BtmWidth(X))
                        outputFile.WriteLine(BtmSS(X))
                        outputFile.WriteLine(BtmDepth(X))
                        outputFile.WriteLine(BtmVoids(X))
                        outputFile.WriteLine(BtmRows(X))

                        outputFile.WriteLine("Contours =========================")
                        outputFile.WriteLine(CBtmElev(X))
                        outputFile.WriteLine(CVoids(X))
                        outputFile.WriteLine(CVolumeBy(X))
                        outputFile.WriteLine(CRows(X))

                        outputFile.WriteLine("Manual =========================")
                        outputFile.WriteLine(MBtmElev(X))
                        outputFile.WriteLine(MRows(X))

                        Dim n As Integer
                        outputFile.WriteLine("Stage-Storage-Discharge =========================")

                        ' Four storage tables, indices 0 through 3, are written. Each has its
                        ' StorageType line, then five values per row for rows 0 through Grows.
                        ' With Grows = 20 that is 1 + 5 × 21 = 106 lines per table, 424 in all.
                        Y = 0 '1/26/2015
                        While Y <= 3 '1/26/2015
                            outputFile.WriteLine(StorageType(Y, X))
                            For n = 0 To Grows
                                outputFile.WriteLine(Stg(Y, n, X))
                                outputFile.WriteLine(Elev(Y, n, X))
                                outputFile.WriteLine(Cnt(Y, n, X))
                                outputFile.WriteLine(Ins(Y, n, X))
                                outputFile.WriteLine(Ts(Y, n, X))
                            Next
                            Y = Y + 1 '1/26/2015
                        End While

                        ' These point arrays run from 0 through PondPts inclusive, so each loop
                        ' here writes PondPts + 1 rows.
                        For Y = 0 To PondPts 'can't write savestor b/c it's not completely calc until after .needsaved
                            outputFile.WriteLine(Stag(Y, X))
                            outputFile.WriteLine(Dis(Y, X))
                            outputFile.WriteLine(Acst(Y, X))
                            outputFile.WriteLine(Ele(Y, X))
                            outputFile.WriteLine(Inst(Y, X))
                            outputFile.WriteLine(Cta(Y, X))
                        Next
                        outputFile.WriteLine(Tail(X))

                        outputFile.WriteLine(RiserHG(PondPts, X))
                        outputFile.WriteLine(ExfilRate(X))
                        outputFile.WriteLine(ExtractExfilOutflow(X)) '2/11/16
                        outputFile.WriteLine(ExfilContour(X)) '2/11/16

                        outputFile.WriteLine("Exfiltration Qs =========================")
                        For n = 0 To PondPts '2/11/2016
                            outputFile.WriteLine(QExfil(n, X))
                        Next
                        outputFile.WriteLine("User Qs =========================")
                        For n = 0 To PondPts '2/11/2016
                            outputFile.WriteLine(KnownQ(n, X))
                        Next

                        ' Each outlet from 1 through MaxOutlets writes its flow table (four values
                        ' for each point 0 through PondPts), then a header and eleven culvert
                        ' values, then a header and nine weir values. With PondPts = 50, one
                        ' outlet produces 4 × 51 + 1 + 11 + 1 + 9 = 226 lines.
                        outputFile.WriteLine("Culverts & Weir Qs =========================")
                        Y = 1
                        While Y <= MaxOutlets '9/20/16
                            For n = 0 To PondPts 'XXX 11/02/2017 changed from PondPts-1 to PondPts
                                outputFile.WriteLine(Regime(n, Y, X))
                                outputFile.WriteLine(WeirRegime(n, Y, X))
                                outputFile.WriteLine(QCulv(n, Y, X))
                                outputFile.WriteLine(QWeir(n, Y, X))
                            Next

                            outputFile.WriteLine("Culverts =========================")
                            outputFile.WriteLine(CulvType(Y, X))
                            outputFile.WriteLine(CSR(Y, X))
                            outputFile.WriteLine(CSS(Y, X))
                            outputFile.WriteLine(CSN(Y, X))
                            outputFile.WriteLine(CSI(Y, X))
                            outputFile.WriteLine(CSC(Y, X))
                            outputFile.WriteLine(NV(Y, X))
                            outputFile.WriteLine(SINV(Y, X))
                            outputFile.WriteLine(RL(Y, X))
                            outputFile.WriteLine(CSM(Y, X))
                            outputFile.WriteLine(ActiveCulv(Y, X))

                            outputFile.WriteLine("Weirs =========================")
                            outputFile.WriteLine(RiserShape(X))
                            outputFile.WriteLine(WSL(Y, X))
                            outputFile.WriteLine(WSC(Y, X))
                            outputFile.WriteLine(WSEL(Y, X))
                            outputFile.WriteLine(WSELUp(Y, X)) '3/13/2019 added for new Column in Weir Tab
                            outputFile.WriteLine(WSEX(Y, X))
                            outputFile.WriteLine(WSM(Y, X))
                            outputFile.WriteLine(WType(Y, X))
                            outputFile.WriteLine(ActiveWeir(Y, X))

                            Y = Y + 1
                        End While

                    End If
                Next

                ' The IDF section starts only after every pond slot has been written.
                outputFile.WriteLine("VeldaTix IDF Data")
                outputFile.WriteLine(IdfFilename)
                outputFile.WriteLine(IDFFilePath)
                outputFile.WriteLine(IDFDevMethod)
                outputFile.WriteLine(IdfType)
                outputFile.WriteLine(IDFChartTitle)
                ' Only the FHA and Poly types get the two caption lines. Any other IdfType writes
                ' none here, so the next line is already the first coefficient row.
                Select Case IdfType
                    Case "FHA"
                        outputFile.WriteLine("I = B/(Tc + D)^E)")
                        outputFile.WriteLine("Equation Coefficients = B, D, E, n/a")
                    Case "Poly"
                        outputFile.WriteLine("I = A + BX + CX^2 + DX^3")
                        outputFile.WriteLine("Equation Coefficients = A, B, C, D")
                End Select

                ' One comma-joined line of five coefficients per storm, 1 through Idf.
                For X = 1 To Idf 'Storms
                    Gstr = Cf(X).ToString & "," & CoeffB(X).ToString & "," & CoeffD(X).ToString & "," & CoeffE(X).ToString & "," & CoeffF(X).ToString
                    outputFile.WriteLine(Gstr)
                Next

                outputFile.WriteLine("Intermediate Intensity Values = 5-min, 15-min, 30-min, 60-min")
                ' One comma-joined line of four intermediate values per storm, 1 through Idf.
                For X = 1 To Idf 'Custom Design Storm
                    Gstr = Min5(X).ToString & "," & Min15(X).ToString & "," & Min30(X).ToString & "," & Min60(X).ToString
                    outputFile.WriteLine(Gstr)
                Next

                outputFile.WriteLine("VeldaTix Custom Design Storm")
                outputFile.WriteLine(CustomStormFilename)
                outputFile.WriteLine(CustomStormFilePath)
                ' Custom storms start at index 21, so storms 1 to 20 appear only in the
                ' precipitation section above. If NoStorms is below 21, this loop writes nothing.
                Dim crn As Integer = NoStorms
                Y = 21

                While Y <= crn
                    outputFile.WriteLine(DistName(Y))
                    outputFile.WriteLine(StmTI(Y))
                    outputFile.WriteLine(StmDur(Y))
                    ' Values are written only when StmTI is positive, which keeps the division
                    ' below away from zero. The count is StmDur × 60 / StmTI, rounded by CInt:
                    ' with StmDur = 24 and StmTI = 6 that gives 1440 / 6 = 240 cumulative and 240
                    ' incremental values. CInt rounds halves to even, so 7.5 becomes 8.
                    If StmTI(Y) > 0 And StmDur(Y) >= 0 Then

                        outputFile.WriteLine("Dimensionless Cumulative Values")
                        Dim crn2 As Integer = CInt((StmDur(Y) * 60) / StmTI(Y))
                        For X = 1 To crn2
                            outputFile.WriteLine(Pt(Y, X, 0))
                        Next
                        outputFile.WriteLine("Dimensionless Incremental Values")
                        Dim crn3 As Integer = CInt((StmDur(Y) * 60) / StmTI(Y))
                        For X = 1 To crn3
                            outputFile.WriteLine(Pr(Y, X, 0))
                        Next
                    End If
                    Y = Y + 1
                End While

                ' The background image settings and the two per-pond blocks below are written with
                ' no condition, so their length is fixed by MaxPonds and MaxOutlets.
                outputFile.WriteLine(BGImageOn)
                outputFile.WriteLine(BGImageFilename)
                outputFile.WriteLine(BGImageFilePath)

                ' Each pond writes two description and volume pairs, then two values per outlet.
                For X = 1 To MaxPonds
                    outputFile.WriteLine(FSpDescr(1, X))
                    outputFile.WriteLine(FSpVol(1, X))
                    outputFile.WriteLine(FSpDescr(2, X))
                    outputFile.WriteLine(FSpVol(2, X))
                    For Y = 1 To MaxOutlets
                        outputFile.WriteLine(CSRP(Y, X))
                        outputFile.WriteLine(WSClog(Y, X))
                    Next
                Next

                ' Eight values per pond slot, written for every slot from 1 to MaxPonds.
                For X = 1 To MaxPonds
                    'xxx 7/22/2020 added new units for UG chambers
                    outputFile.WriteLine(UGModel(X))
                    outputFile.WriteLine(UGSpacing(X))
                    outputFile.WriteLine(UGAbove(X))
                    outputFile.WriteLine(UGBelow(X))
                    outputFile.WriteLine(UGSides(X))
                    outputFile.WriteLine(UGEnds(X))
                    outputFile.WriteLine(UGChStor(X))
                    outputFile.WriteLine(UGByManuf(X))
                Next

                ' The Using block's disposal would also close the writer; closing here just
                ' happens first.
                outputFile.Close()
            End Using
            ' UpdateMRF runs only after the writer has been released and no write has thrown.
            UpdateMRF()

        Catch ex As Exception
            ' On any failure the message is shown, and Exit Sub skips the flag and title reset
            ' below; the Finally block still runs first.
            Mouse.OverrideCursor = Nothing 'leaves the update routine set for Wait otherwise
            MsgBox(ex.Message)
            Exit Sub
        Finally
            Mouse.OverrideCursor = Nothing 'leaves the update routine set for Wait otherwise
        End Try
        Mouse.OverrideCursor = Nothing 'leaves the update routine set for Wait otherwise

        ' Reached only after success, so the flag and title are reset only when the file was
        ' written.
        INeedSaved.ProjectFile = False
        ' The title shows only the file name, followed by the product name and AppVersion.
        Me.Title = HysFilename & " - VeldaTix 2017 " & AppVersion

    End Sub

    ''' <summary>
    ''' Save is refused while the registration setting is false. The Register window is shown
    ''' modally, and the handler returns without saving even if registration completes in that
    ''' window.
    ''' </summary>
    Private Sub MenuSave_Click(sender As Object, e As RoutedEventArgs) Handles MenuSave.Click

        If My.Settings.IsReg = False Then 'key hasn't been registered
            Dim regwin As New Register
            regwin.ShowDialog()

            Exit Sub 'send it back, no work allowed for trial
        End If
        ' Both name and path must be non-empty to save in place. VB treats Nothing and an empty
        ' string alike here, so a blank name also goes to SaveDialog.
        If HysFilename <> Nothing And HysFilePath <> Nothing Then
            SaveProjectFileNew()
        Else
            SaveDialog()
        End If

    End Sub

    ''' <summary>
    ''' Registered users go through SaveProjectDialog before the open dialog appears. Unregistered
    ''' users skip that step, but the open dialog is shown in both cases.
    ''' </summary>
    Private Sub MenuOpen_Click(sender As Object, e As RoutedEventArgs) Handles MenuOpen.Click
        If My.Settings.IsReg = True Then
            SaveProjectDialog()

        End If
        OpenHysDialog()
    End Sub

    Public Sub OpenHysDialog()
        Dim DLG As New Microsoft.Win32.OpenFileDialog
        DLG.DefaultExt = ".hys"
        DLG.Filter = "VeldaTix file (.hys)|*.hys"
        ' ShowDialog returns a nullable Boolean, and only an explicit True continues, so a
        ' cancelled or closed dialog leaves the current project as it was.
        Dim Result? As Boolean = DLG.ShowDialog()
        If Result = True Then
            Dim DirName As String = DLG.FileName
            ' HysFilename keeps only the name part, which the title and the Save check use, while
            ' HysFilePath keeps the full path that SaveProjectFileNew writes to. Both are set
            ' before StartUp and loading run.
            HysFilename = System.IO.Path.GetFileName(DLG.FileName)
            HysFilePath = System.IO.Path.GetFullPath(DLG.FileName)
            StartUp()

            labelContent = "Label" 'on Plan tab "Objects", "None", "Number", "Descriptions"
            ShowPlanLabels = True
            ' Icons for every slot from 1 through MaxHyd are removed before loading, whether or
            ' not the slot is in use.
            For X = MaxHyd To 1 Step -1
                RemoveIconImage(X)
            Next

            ' OpenProjectFile fills the shared arrays. The steps after it rebuild storms, grids
            ' and the canvas from those arrays, so they must stay after it.
            OpenProjectFile()
            BuildStormArrays() 'in case it wasn't filled with Built-in or custom design storm. If options have changed, then manual input is from custom design storm tab
            SetupQuickResultsGrid()  'Need this line to reset the list for UpdateRectHyd to properly recalculation over section ends
            DragSelector = False
            CanvasSelectorMU()
            IsDragging = False
            ImHit = False
            ' Selection slots run from 0 through MaxSelections inclusive, and all are cleared to
            ' zero.
            For X = 0 To MaxSelections '5/10/2015
                HydSelections(X) = 0 'for selecting hydrographs
            Next

            ' Icons and labels are added only for slots with a non-empty HydType, and connections
            ' are drawn after every icon has been added.
            For X = 1 To MaxHyd
                If HydType(X) <> "" Then
                    AddNewIcon(X)

                    DrawPlanLabels(X) '5/6/2019
                End If
            Next
            DrawConnections()
            TurnOffSelectorRect()
            SizeCanvas() 'loading from older hys versions
            SetUpTableGrid()
            GetNextHydrograph() 'sets hydrograph number
            ' The row passed is HNo − 1, so with HNo = 3 the row at index 2, the third row, is
            ' selected.
            GridTable.Select(HNo - 1, 0, True)
            ChooseInputTab()

            SetupChartList()
            SetupYearRadButs()
            'Set times for play
            Initialize()

            StatusBarBGImageName.Text = BGImageFilename
            ' Reached only when a file was chosen, so a freshly loaded project starts out marked
            ' as unmodified.
            INeedSaved.ProjectFile = False 'ok to save
        End If

    End Sub

End Class
