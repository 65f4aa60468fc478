' Loads a saved project from the text file at STXFilePath into shared arrays and settings, reading
' one value per line with the Visual Basic FileOpen and LineInput runtime calls. The read is
' strictly positional. A title and a unit flag come first. Then come fixed-count sections for
' channels, weirs, orifices, inlets and hydrographs, followed by precipitation, IDF data, the
' selected tab and two optional trailing sections. Some records hold extra lines only when a
' method or type field has a given value, so whatever writes the file must apply the same tests in
' the same order. After a full read the ribbon and tab selection are restored and UpdateMRF is
' called, while any exception sends control to Startup instead.
Imports System.Windows
Imports System.Windows.Input
Imports C1.WPF.FlexGrid
Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' STXFilePath must name the file before this is called, and GoMetric must already hold the
    ''' current unit setting, because the file's flag is checked against it.
    ''' </summary>
    Sub OpenProjectFile()
        Dim iFile, ItemSel, TabCount As Integer
        Dim sInput As String = ""

        ' The initial value is only a default, because the file's third line replaces it before
        ' any test.
        Dim bType As Boolean = GoMetric
        Dim LoadFailed As Boolean = False
        ' The wait cursor is cleared on each way out: the unit-mismatch exit, the catch block and
        ' the normal end.
        Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait

        Dim str() As String

        Try
            ' FreeFile supplies an unused file number, and the same number is closed again in
            ' Finally.
            iFile = FreeFile()

            FileOpen(iFile, STXFilePath, OpenMode.Input)

            ' The first line is a header and is discarded. The project title is the second line.
            sInput = LineInput(iFile)
            ProjTitle = LineInput(iFile)

            ' The text is converted to Boolean on assignment. Text that cannot be converted throws
            ' and lands in the catch block.
            bType = LineInput(iFile)
            ' A mismatch leaves every array untouched, for example a metric file opened while
            ' GoMetric is False. Only the title and file name are cleared.
            If bType <> GoMetric Then
                Msg = "The system units of this file do not match the current Project Settings."
                Msg += vbCr + vbCr + "Please reset the units in Project Settings before opening."
                MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Hand)
                FileClose(iFile)
                ProjTitle = ""
                STXFilename = ""
                SetWindowTitle()
                Mouse.OverrideCursor = Nothing
                Exit Sub
            Else : GoMetric = bType
            End If

            ' Each channel record is one discarded label line and then fourteen fixed values, each
            ' converted from text to the element type of its array. A value that cannot be
            ' converted throws and aborts the whole load.
            For SharedIndex = 1 To Max  '' Channel
                sInput = LineInput(iFile)

                ChId(SharedIndex) = LineInput(iFile)
                ChType(SharedIndex) = LineInput(iFile)
                ChBWidth(SharedIndex) = LineInput(iFile)
                SideSlopeL(SharedIndex) = LineInput(iFile)
                SideSlopeR(SharedIndex) = LineInput(iFile)
                ChDepthDia(SharedIndex) = LineInput(iFile)
                ChSlinv(SharedIndex) = LineInput(iFile)
                ChInvEl(SharedIndex) = LineInput(iFile)
                ChNvc(SharedIndex) = LineInput(iFile)
                ChMethod(SharedIndex) = LineInput(iFile)

                ChQMin(SharedIndex) = LineInput(iFile)
                ChQMax(SharedIndex) = LineInput(iFile)
                ChQIncr(SharedIndex) = LineInput(iFile)
                ChKnownD(SharedIndex) = LineInput(iFile)

                ' Method 3 records carry a label line plus MaxUserQs ID/flow pairs. If MaxUserQs
                ' were 10, that adds 21 lines, and other methods add none.
                If ChMethod(SharedIndex) = 3 Then
                    sInput = LineInput(iFile)
                    For SecondaryIndex = 1 To MaxUserQs
                        ChUserQsID(SecondaryIndex, SharedIndex) = LineInput(iFile)
                        ChUserQs(SecondaryIndex, SharedIndex) = LineInput(iFile)
                    Next
                End If

                ' Types up to 5 add a label line plus MaxUserPts groups of three values. Higher
                ' types have no point block at all.
                If ChType(SharedIndex) <= 5 Then
                    sInput = LineInput(iFile)
                    For SecondaryIndex = 1 To MaxUserPts
                        ' The first two values of each point go to middle index 0 and 1 of StaEl.
                        StaEl(SecondaryIndex, 0, SharedIndex) = LineInput(iFile)
                        StaEl(SecondaryIndex, 1, SharedIndex) = LineInput(iFile)
                        ChUNvc(SecondaryIndex, SharedIndex) = LineInput(iFile)
                    Next
                End If
            Next

            ' Weir records follow the channel pattern, with seventeen fixed values and the same
            ' method-3 user-flow block.
            For SharedIndex = 1 To Max
                sInput = LineInput(iFile)

                WrId(SharedIndex) = LineInput(iFile)
                WrType(SharedIndex) = LineInput(iFile)
                WrCrestLen(SharedIndex) = LineInput(iFile)
                WrDepthDia(SharedIndex) = LineInput(iFile)
                WrSideSlope(SharedIndex) = LineInput(iFile)
                WrAngle(SharedIndex) = LineInput(iFile)
                WrCoeff(SharedIndex) = LineInput(iFile)
                WrCrestEl(SharedIndex) = LineInput(iFile)
                WrLenX(SharedIndex) = LineInput(iFile)
                WrCrestElUp(SharedIndex) = LineInput(iFile)
                WrTw(SharedIndex) = LineInput(iFile)
                WryMinAdjust(SharedIndex) = LineInput(iFile)

                WrMethod(SharedIndex) = LineInput(iFile)
                WrQMin(SharedIndex) = LineInput(iFile)
                WrQMax(SharedIndex) = LineInput(iFile)
                WrQIncr(SharedIndex) = LineInput(iFile)
                WrKnownD(SharedIndex) = LineInput(iFile)

                If WrMethod(SharedIndex) = 3 Then
                    sInput = LineInput(iFile)
                    For SecondaryIndex = 1 To MaxUserQs
                        WrUserQsID(SecondaryIndex, SharedIndex) = LineInput(iFile)
                        WrUserQs(SecondaryIndex, SharedIndex) = LineInput(iFile)
                    Next
                End If
            Next

            ' Orifice records use sixteen fixed values and the same method-3 block.
            For SharedIndex = 1 To Max
                sInput = LineInput(iFile)

                OrId(SharedIndex) = LineInput(iFile)
                OrType(SharedIndex) = LineInput(iFile)
                OrDia(SharedIndex) = LineInput(iFile)
                OrSpan(SharedIndex) = LineInput(iFile)
                OrHoles(SharedIndex) = LineInput(iFile)
                OrHt(SharedIndex) = LineInput(iFile)
                OrElev(SharedIndex) = LineInput(iFile)
                OrMaxHd(SharedIndex) = LineInput(iFile)
                OrCoeff(SharedIndex) = LineInput(iFile)
                OrTw(SharedIndex) = LineInput(iFile)
                OryMinAdjust(SharedIndex) = LineInput(iFile)

                OrMethod(SharedIndex) = LineInput(iFile)
                OrQMin(SharedIndex) = LineInput(iFile)
                OrQMax(SharedIndex) = LineInput(iFile)
                OrQIncr(SharedIndex) = LineInput(iFile)
                OrKnownD(SharedIndex) = LineInput(iFile)

                If OrMethod(SharedIndex) = 3 Then
                    sInput = LineInput(iFile)
                    For SecondaryIndex = 1 To MaxUserQs
                        OrUserQsID(SecondaryIndex, SharedIndex) = LineInput(iFile)
                        OrUserQs(SecondaryIndex, SharedIndex) = LineInput(iFile)
                    Next
                End If
            Next

            ' Inlet records use twenty fixed values.
            For SharedIndex = 1 To Max
                sInput = LineInput(iFile)

                InId(SharedIndex) = LineInput(iFile)
                Inltype(SharedIndex) = LineInput(iFile)
                InL(SharedIndex) = LineInput(iFile)
                InGs(SharedIndex) = LineInput(iFile)
                InSw(SharedIndex) = LineInput(iFile)
                InSx(SharedIndex) = LineInput(iFile)
                InTh(SharedIndex) = LineInput(iFile)
                InGw(SharedIndex) = LineInput(iFile)

                GArea(SharedIndex) = LineInput(iFile)
                GtL(SharedIndex) = LineInput(iFile)
                GtW(SharedIndex) = LineInput(iFile)

                InlSag(SharedIndex) = LineInput(iFile)
                DepInl(SharedIndex) = LineInput(iFile)
                GutterNv(SharedIndex) = LineInput(iFile)
                Clog(SharedIndex) = LineInput(iFile)

                InMethod(SharedIndex) = LineInput(iFile)
                InQMin(SharedIndex) = LineInput(iFile)
                InQMax(SharedIndex) = LineInput(iFile)
                InQIncr(SharedIndex) = LineInput(iFile)

                ' For inlets the user-flow block follows method 2, not 3.
                If InMethod(SharedIndex) = 2 Then
                    sInput = LineInput(iFile)
                    For SecondaryIndex = 1 To MaxUserQs
                        InUserQsID(SecondaryIndex, SharedIndex) = LineInput(iFile)
                        InUserQs(SecondaryIndex, SharedIndex) = LineInput(iFile)
                    Next
                End If
            Next

            ' Each hydrograph record holds eleven fixed values, then the composite and segment
            ' tables.
            For SharedIndex = 1 To Max
                sInput = LineInput(iFile)

                HydType(SharedIndex) = LineInput(iFile)
                HyId(SharedIndex) = LineInput(iFile)

                DArea(SharedIndex) = LineInput(iFile)
                RunoffCoefficients(SharedIndex) = LineInput(iFile)

                TcMethod(SharedIndex) = LineInput(iFile)
                BasinStorage(SharedIndex) = LineInput(iFile)
                HydrographLength(SharedIndex) = LineInput(iFile)
                TimeOfConcentration(SharedIndex) = LineInput(iFile)

                RtnPd(SharedIndex) = LineInput(iFile)
                QT(SharedIndex) = LineInput(iFile)
                MRSDF(SharedIndex) = LineInput(iFile)

                ' The composite rows have no label line, and their arrays put the record index
                ' first, the reverse of the channel user-flow arrays.
                For SecondaryIndex = 1 To MaxComposite
                    CompA(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    CompC(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    CompDesc(SharedIndex, SecondaryIndex) = LineInput(iFile)
                Next

                ' After one label line come exactly three segments of twelve values each, whatever
                ' values the record holds.
                sInput = LineInput(iFile)
                For SecondaryIndex = 1 To 3
                    SheetDescr(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    SheetNv(SharedIndex, SecondaryIndex) = LineInput(iFile)

                    SheetFl(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    SheetPrecip(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    SheetSlope(SharedIndex, SecondaryIndex) = LineInput(iFile)

                    ShallowFl(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    ShallowSlope(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    ShallowSurface(SharedIndex, SecondaryIndex) = LineInput(iFile)

                    ChannelArea(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    ChannelWp(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    ChannelSlope(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    ChannelNv(SharedIndex, SecondaryIndex) = LineInput(iFile)
                    ChannelFl(SharedIndex, SecondaryIndex) = LineInput(iFile)
                Next
            Next

            sInput = LineInput(iFile)
            PrecipFilename = LineInput(iFile)
            PrecipFilePath = LineInput(iFile)
            ' Each storm contributes three lines and then Idf pairs of flag and depth.
            For SecondaryIndex = 1 To NoStorms
                DistName(SecondaryIndex) = LineInput(iFile)
                StmDur(SecondaryIndex) = LineInput(iFile)
                ActiveStorm(SecondaryIndex) = LineInput(iFile)
                For SharedIndex = 1 To Idf
                    ' ActiveP is indexed only by return period, so each storm's pass overwrites it
                    ' and the last storm's values remain.
                    ActiveP(SharedIndex) = LineInput(iFile)
                    Precip(SecondaryIndex, SharedIndex) = LineInput(iFile)
                Next
            Next

            sInput = LineInput(iFile)
            IdfFilename = LineInput(iFile)
            IDFFilePath = LineInput(iFile)
            IDFDevMethod = LineInput(iFile)
            IdfType = LineInput(iFile)
            IDFChartTitle = LineInput(iFile)

            ' Two heading lines come before the coefficient rows and are discarded.
            sInput = LineInput(iFile)
            sInput = LineInput(iFile)
            For SharedIndex = 1 To Idf
                sInput = LineInput(iFile)
                ' Each row must hold at least five comma-separated fields, or str(4) throws. Extra
                ' fields are ignored. Val returns 0 for a field that does not start with a number,
                ' so "2.5,x,1,1,1" gives CoeffB 0 without an error.
                str = sInput.Split(",")
                IdfScaleFactors(SharedIndex) = Val(str(0))
                CoeffB(SharedIndex) = Val(str(1))
                CoeffD(SharedIndex) = Val(str(2))
                CoeffE(SharedIndex) = Val(str(3))
                CoeffF(SharedIndex) = Val(str(4))
            Next

            sInput = LineInput(iFile)
            For SharedIndex = 1 To Idf
                sInput = LineInput(iFile)
                str = sInput.Split(",")
                ' Each depth row needs at least four fields.
                Min5(SharedIndex) = Val(str(0))
                Min15(SharedIndex) = Val(str(1))
                Min30(SharedIndex) = Val(str(2))
                Min60(SharedIndex) = Val(str(3))
            Next

            sInput = LineInput(iFile)
            ItemSel = LineInput(iFile)
            TabCount = MainTab.Items.Count
            ' An out-of-range index falls back to the first tab. With 6 tabs, a stored 7 or -1
            ' becomes 0.
            If ItemSel >= TabCount Or ItemSel < 0 Then ItemSel = 0
            ' Files that end after the tab index still load, and UseWeightedVol then keeps its
            ' current values.
            If Not EOF(iFile) Then
                sInput = LineInput(iFile)
                For SharedIndex = 1 To Max
                    UseWeightedVol(SharedIndex) = LineInput(iFile)
                Next
            End If

            ' EOF is tested only before this section starts, so a file cut off inside it throws.
            If Not EOF(iFile) Then
                For SharedIndex = 1 To Max
                    sInput = LineInput(iFile)

                    GwId(SharedIndex) = LineInput(iFile)

                    GwBtmElev(SharedIndex) = LineInput(iFile)
                    GwBtmLen(SharedIndex) = LineInput(iFile)
                    GwBtmWid(SharedIndex) = LineInput(iFile)
                    GwSideSlope(SharedIndex) = LineInput(iFile)
                    GwPondDepth(SharedIndex) = LineInput(iFile)
                    GwPondVoids(SharedIndex) = LineInput(iFile)
                    GwSHGWElev(SharedIndex) = LineInput(iFile)
                    GwImpElev(SharedIndex) = LineInput(iFile)

                    GwKvs(SharedIndex) = LineInput(iFile)
                    Gwf(SharedIndex) = LineInput(iFile)
                    GwFS(SharedIndex) = LineInput(iFile)
                    GwKh(SharedIndex) = LineInput(iFile)
                    GwTreatVol(SharedIndex) = LineInput(iFile)

                    GwEqArea(SharedIndex) = LineInput(iFile)
                    GwEqDepth(SharedIndex) = LineInput(iFile)
                    GwEqPerim(SharedIndex) = LineInput(iFile)
                    GwEqL(SharedIndex) = LineInput(iFile)
                    GwEqW(SharedIndex) = LineInput(iFile)
                Next
            End If

            FileClose(iFile)

            ' The ribbon is set first, and the tab control copies the ribbon's index rather than
            ' ItemSel directly.
            Ribbon.SelectedIndex = ItemSel
            MainTab.SelectedIndex = Ribbon.SelectedIndex
            ' UpdateMRF runs only after every section has been read without error.
            UpdateMRF()

        Catch ex As Exception
            ' The wait cursor is cleared before the message box opens. Startup then drops the
            ' values read before the failure, so, as after a unit mismatch, no project is open.
            Mouse.OverrideCursor = Nothing
            ' Only the exception text is shown, with no indication of which value or line failed.
            MsgBox(ex.Message)
            LoadFailed = True
            STXFilename = ""
            ProjTitle = ""
            Call Startup()
        Finally
            ' Finally also runs on the unit-mismatch Exit Sub, so the file is closed there as
            ' well.
            FileClose(iFile)
        End Try

        ' This runs after both a full load and a caught failure, but not after the unit-mismatch
        ' exit. The model matches the file on disk unless the read failed part way.
        INeedSaved = LoadFailed
        Mouse.OverrideCursor = Nothing
        SetWindowTitle()
    End Sub


End Class
