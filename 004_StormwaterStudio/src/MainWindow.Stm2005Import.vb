' Imports a legacy line-oriented drainage project file that the caller has already opened under
' fileNum. It copies the title, per-line records and IDF curve coefficients into shared MainMod
' fields and arrays. Every value is read by position with LineInput, so each discarded read keeps
' later fields aligned, and adding or removing a read shifts everything after it. A unit mismatch
' or an oversized line count stops the import early. Each of the three Exit Sub paths closes the
' file and clears or resets the project state it touched.
Imports System.Windows
Imports System.Windows.Input

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '-------------------- Canvas1 Variables use in Mouse Events

    '--------------------------------------------------------

    Public Sub OpenSTM2005(ByVal fileNum As Integer)
        ' Line is a scratch buffer, mostly holding lines that are read only to move the file
        ' position forward.
        Dim Line As String = ""
        ' This starts from the current system setting but is overwritten by the unit flag read
        ' just below.
        Dim IsMetric As Boolean = MainMod.GoMetric


        'Get Title
        MainMod.ProjTitle = GetStmVal(LineInput(fileNum)).Replace(Chr(34), "")
        'Get Units 
        Line = GetStmVal(LineInput(fileNum))
        ' This is a substring test, so any value containing TRUE counts as metric. Anything else,
        ' including an empty value, is treated as U.S. Customary.
        If Line.Contains("TRUE") Then
            IsMetric = True
        Else
            IsMetric = False
        End If
        ' The import never converts units, so a file whose units differ from the current system
        ' setting is refused.
        If Not IsMetric = MainMod.GoMetric Then
            Select Case IsMetric
                Case True
                    MainMod.Msg = "The units of this file are in Metric."
                    MainMod.Msg += vbCr & "Please reset your System Units to Metric before opening."
                Case False
                    MainMod.Msg = "The units of this file are in U.S. Customary"
                    MainMod.Msg += vbCr & "Please reset your System Units to U.S. Customary before opening."
            End Select
            MessageBox.Show(MainMod.Msg, "Incompatible Units", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            ' Only the title has been written so far, so clearing the title, filename and save
            ' flag leaves no half-named project.
            FileClose(fileNum)
            MainMod.ProjTitle = ""
            MainMod.INeedSaved.ProjectFile = False ' Once Reset set to false
            MainMod.SwsFilename = ""
            Exit Sub

        End If


        ' The wait cursor is set only after the unit check, so the abort above has nothing to
        ' restore; the line-count abort below must reset it.
        System.Windows.Input.Mouse.OverrideCursor = Cursors.Wait
        ' The declared record count drives the main loop below, and each record is a fixed block
        ' of lines.
        MainMod.LastLineNo = GetStmVal(LineInput(fileNum)) 'Get the # of Lines 
        ' The test uses >=, so a file declaring exactly Max lines is also rejected; with a Max of
        ' 100, a file declaring 100 lines fails. The message wording depends on the registration
        ' setting.
        If MainMod.LastLineNo >= MainMod.Max Then
            If My.Settings.IsReg = False Then
                MainMod.Msg = "This file contains " & MainMod.LastLineNo.ToString & " Lines." & vbCr
                MainMod.Msg = MainMod.Msg & "Trial verison is limited to " & MainMod.Max.ToString & "."
            Else
                MainMod.Msg = "Number of Lines cannot exceed " & Format(MainMod.Max, "##0")
            End If
            MessageBox.Show(MainMod.Msg, "Open File Error", System.Windows.MessageBoxButton.OK, MessageBoxImage.Asterisk)
            FileClose(fileNum)
            MainMod.ProjTitle = ""
            MainMod.INeedSaved.ProjectFile = False ' Once Reset set to false
            MainMod.SwsFilename = ""
            System.Windows.Input.Mouse.OverrideCursor = Nothing
            ' LastLineNo is zeroed so the rejected count does not linger in shared state.
            MainMod.LastLineNo = 0
            Exit Sub
        End If
        '==========================================
        'Get past 13 lines of the Control settings
        For MainMod.CursorX = 1 To 13
            ' The shared field MainMod.CursorX serves as the loop counter here and in later loops,
            ' so its value after each loop is whatever the last loop left.
            Line = LineInput(fileNum)
        Next
        '=================================================
        'Get Intialloss,Time step,runoffmethod,snow,selecteveCoeff,flatconstant,flatsmallflow
        'FlatSmallConst
        'get offsetflag,minslope,ContinuousFlag,accumulateq,swell,Kadjustment and Lid Pump
        'LidPump,And runoffMethod,checkstahese
        '==================================================== 8 Lines +9
        Line = LineInput(fileNum)
        Line = LineInput(fileNum)
        Line = LineInput(fileNum)
        Line = LineInput(fileNum)
        Line = LineInput(fileNum)
        Line = LineInput(fileNum)
        Line = LineInput(fileNum)
        Line = LineInput(fileNum)
        ' MinTc is the ninth line after the control block, so the eight discarded reads above must
        ' stay to keep it aligned.
        MainMod.MinTc = GetStmVal(LineInput(fileNum))
        '===========================================
        'Skip SaveOriFlag,Save BmpFlag, SnowFlag
        Line = LineInput(fileNum)
        Line = LineInput(fileNum)
        Line = LineInput(fileNum)

        ' These split buffers hold the comma-separated IDF rows read near the end.
        Dim coeffBParts As String()
        Dim coeffDParts As String()
        Dim coeffEParts As String()
        Dim coeffFParts As String()
        Dim minParts As String()

        '=========================================
        'Fill data grid
        'Get Flow Line Deatils
        '========================================

        For MainMod.CursorX = 1 To MainMod.LastLineNo

            ' The first line of each record is read and not used.
            Line = GetStmVal(LineInput(fileNum)).Replace(Chr(34), "")
            ' This Program can not use a stm line name without a Line ID
            'Get Id
            'already gotten
            'get link Name from IdMemo
            '199 Stmlinenum Memo the Link name =IDLabel
            MainMod.LId(MainMod.CursorX) = GetStmVal(LineInput(fileNum)).Replace(Chr(34), "")
            'get direct
            MainMod.DnsLn(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'neglect Upstrean Coord info
            Line = LineInput(fileNum)
            ' The coordinate line is comma-separated, and the zero-based fields 2 and 3 are taken
            ' as X and Y, so it needs at least four fields. Val reads leading numeric text, so
            ' "12.5ft" gives 12.5 and non-numeric text gives 0.
            Dim verts As String() = Line.Split(Char.Parse(","))
            MainMod.ReachStartXs(MainMod.CursorX) = Val(verts(2))
            MainMod.YcrdD(MainMod.CursorX) = Val(verts(3))
            'neglect Downstrean Coord info
            Line = LineInput(fileNum)
            ' This parses the downstream coordinate line the same way; its Y goes to Ycrd, while
            ' the upstream Y went to YcrdD.
            Dim verts2 As String() = Line.Split(Char.Parse(","))
            MainMod.ReachEndXs(MainMod.CursorX) = Val(verts2(2))
            MainMod.Ycrd(MainMod.CursorX) = Val(verts2(3))
            'get angle
            MainMod.Ang(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get bearing
            MainMod.Bearing(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get Design Q
            MainMod.DQ(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'Get  ' LENght
            Line = LineInput(fileNum)

            'get Mn
            Line = LineInput(fileNum)
            'get Slope
            Line = LineInput(fileNum)
            'Get Area
            MainMod.Area(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'G3t RC
            MainMod.RC(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'Get Inittime
            MainMod.InTm(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'Get route Time
            MainMod.ReachLengths(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get Up Invert
            MainMod.InvD(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get SW Drop
            MainMod.SLInv(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get Down Invert
            MainMod.InvU(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get Def Drop
            MainMod.PRise(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get D/S Span
            MainMod.PSpan(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get Number of Barrels
            MainMod.BaseNodeCount(MainMod.CursorX) = 1 '    can not get from stm
            'get Hydralic time
            MainMod.ManningN(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            ' The shape text is matched exactly after quotes are removed, so "cir", an empty value
            ' or any unknown text falls to 0, the same as "Cir".
            Line = GetStmVal(LineInput(fileNum)).Replace(Chr(34), "")
            Select Case Line
                Case "Cir"
                    MainMod.LType(MainMod.CursorX) = 0
                Case "Ell"
                    MainMod.LType(MainMod.CursorX) = 1
                Case "Box"
                    MainMod.LType(MainMod.CursorX) = 2
                Case Else
                    MainMod.LType(MainMod.CursorX) = 0
            End Select
            'Get Gedepth
            Line = LineInput(fileNum)
            ' The line just before this was discarded, and the next two values fill
            ' GroundElevationDown and EndElevations.
            MainMod.GroundElevationDown(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'Get Gewidth
            MainMod.EndElevations(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get Inlet Type
            MainMod.Inltype(MainMod.CursorX) = Val(GetStmVal(LineInput(fileNum)))
            ' File inlet codes 0 to 3 are kept, and codes 4 to 8 are remapped to this program's
            ' numbering; for example, file code 7 becomes 4 and code 4 becomes 6. Any other value
            ' is stored unchanged.
            Select Case MainMod.Inltype(MainMod.CursorX)
                Case 0 'Arched Culvert

                Case 1 'Circular Culvert

                Case 2 'Close Top Clv Oht

                Case 3 'Close Top Clv HW14

                Case 4 'Clv Rnd-Top Headwall
                    MainMod.Inltype(MainMod.CursorX) = 6
                Case 5 'Clv Mtr-Top Headwall
                    MainMod.Inltype(MainMod.CursorX) = 7
                Case 6 'Clv Hdwall w/o Wingw
                    MainMod.Inltype(MainMod.CursorX) = 8
                Case 7 'Clv Mitered w/o Slope
                    MainMod.Inltype(MainMod.CursorX) = 4
                Case 8 'Half Clv- Tap Wingw
                    MainMod.Inltype(MainMod.CursorX) = 5
            End Select
            'get outlet type
            Line = LineInput(fileNum)
            ' Both branches read exactly one line, so the record length stays the same; the value
            ' is kept as StartHG only when DnsLn is 0.
            If MainMod.DnsLn(MainMod.CursorX) = 0 Then
                MainMod.StartHG(MainMod.CursorX) = GetStmVal(LineInput(fileNum)).ToString
            Else
                Line = LineInput(fileNum)
            End If
            'get lette height
            Line = LineInput(fileNum)
            'get lett width 
            Line = LineInput(fileNum)
            'get drain inlet number 
            MainMod.DnInl(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get inlet len 
            MainMod.InL(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get inlet depth
            MainMod.InTh(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get grate area
            MainMod.GArea(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'gettotal grate len gtl
            MainMod.GtW(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get grate  len used in capetnty GtL- Inlet Lenght
            MainMod.GtL(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get inlet capcity
            MainMod.InlCap(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'quid ingw INleft GO
            MainMod.InGw(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'qinleft
            MainMod.InGs(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get Sw 
            MainMod.InSw(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get sx 6 
            MainMod.InSx(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'inleftneto
            MainMod.InlSag(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'get channelLib
            MainMod.InLid(MainMod.CursorX) = GetStmVal(LineInput(fileNum)).Replace(Chr(34), "") ' Manning )
            'get shape & geometry
            MainMod.DepInl(MainMod.CursorX) = GetStmVal(LineInput(fileNum))
            'Get velocity input
            MainMod.GutterNv(MainMod.CursorX) = GetStmVal(LineInput(fileNum))

            ' A trailing line closes each record, and reading it aligns the next record's first
            ' line.
            Line = LineInput(fileNum)
        Next
        '=========================================================
        'Get past Hydraulic elmenets and To COORMISC
        'GetOutfall Info
        '==================================================
        MainMod.CursorX = LineInput(fileNum)

        ' The outfall count is read into CursorX and used as the loop bound, and ColumnIndex
        ' counts the outfalls. Each outfall occupies eleven lines, and all of them are discarded.
        For MainMod.ColumnIndex = 1 To MainMod.CursorX
            Line = LineInput(fileNum)
            Line = LineInput(fileNum)
            Line = LineInput(fileNum)
            Line = LineInput(fileNum)
            Line = LineInput(fileNum)
            Line = LineInput(fileNum)
            Line = LineInput(fileNum)
            Line = LineInput(fileNum)
            Line = LineInput(fileNum)
            Line = LineInput(fileNum)
            Line = LineInput(fileNum)
        Next
        '=================================================
        'To IDFPARMS
        '==================================================

        Line = LineInput(fileNum)
        'Get Ifdtype type fha if neccessary 
        MainMod.IdfType = LineInput(fileNum).Replace(Chr(34), "")
        ' The comparison is exact after quotes are removed, so "FHA" selects method 4 and any
        ' other text, including "fha", selects 5.
        If MainMod.IdfType = "FHA" Then
            MainMod.IDFDevMethod = 4
        Else
            MainMod.IDFDevMethod = 5
        End If
        ' CurveCount is not read from the file but comes from existing MainMod state. ReDim sizes
        ' from 0 to CurveCount, and only slots 1 to CurveCount are set to 1.0.
        ReDim MainMod.Coefficients(MainMod.CurveCount)
        For MainMod.CursorX = 1 To MainMod.CurveCount
            MainMod.Coefficients(MainMod.CursorX) = 1.0
        Next
        ' ReDim without Preserve discards any coefficients and duration values held before the
        ' import.
        ReDim MainMod.CoeffB(MainMod.CurveCount)
        ReDim MainMod.CoeffD(MainMod.CurveCount)
        ReDim MainMod.CoeffE(MainMod.CurveCount)
        ReDim MainMod.CoeffF(MainMod.CurveCount)

        ReDim MainMod.Min5(MainMod.CurveCount)
        ReDim MainMod.Min15(MainMod.CurveCount)
        ReDim MainMod.Min30(MainMod.CurveCount)
        ReDim MainMod.Min60(MainMod.CurveCount)
        Line = LineInput(fileNum)
        ' Curve n takes the zero-based field n-1, so each row needs at least CurveCount fields.
        ' With CurveCount 3, the row "1.2,3.4,5.6" gives CoeffB(1)=1.2, CoeffB(2)=3.4 and
        ' CoeffB(3)=5.6.
        coeffBParts = Line.Split(Char.Parse(","))
        For MainMod.CursorX = 1 To MainMod.CurveCount
            MainMod.CoeffB(MainMod.CursorX) = Val(coeffBParts(MainMod.CursorX - 1))
        Next
        Line = LineInput(fileNum)
        coeffDParts = Line.Split(Char.Parse(","))
        For MainMod.CursorX = 1 To MainMod.CurveCount
            MainMod.CoeffD(MainMod.CursorX) = Val(coeffDParts(MainMod.CursorX - 1))
        Next
        Line = LineInput(fileNum)
        coeffEParts = Line.Split(Char.Parse(","))
        For MainMod.CursorX = 1 To MainMod.CurveCount
            MainMod.CoeffE(MainMod.CursorX) = Val(coeffEParts(MainMod.CursorX - 1))
        Next
        Line = LineInput(fileNum)
        coeffFParts = Line.Split(Char.Parse(","))
        For MainMod.CursorX = 1 To MainMod.CurveCount
            MainMod.CoeffF(MainMod.CursorX) = Val(coeffFParts(MainMod.CursorX - 1))
        Next
        ' Eight duration rows fill indexes 1 to 8 of arrays sized by CurveCount, so this relies on
        ' CurveCount being at least 8. Each row supplies its first four fields, narrowed to
        ' Single.
        For MainMod.CursorX = 1 To 8
            Line = LineInput(fileNum)
            minParts = Line.Split(Char.Parse(","))
            MainMod.Min5(MainMod.CursorX) = CSng(Val(minParts(0)))
            MainMod.Min15(MainMod.CursorX) = CSng(Val(minParts(1)))
            MainMod.Min30(MainMod.CursorX) = CSng(Val(minParts(2)))
            MainMod.Min60(MainMod.CursorX) = CSng(Val(minParts(3)))
        Next
        ' The IDF file name is the last line this method reads.
        MainMod.IdfFilename = LineInput(fileNum).Replace(Chr(34), "")

        MainMod.IDFChartTitle = "Imported"

        ' The file is closed before any UI work, so the remaining steps do not touch fileNum.
        FileClose(fileNum)
        ' Line now holds the source name for the success message.
        Line = StmFilename
        ' Only the extension is changed, whatever its case, so "drain.STM" becomes "drain.sws".
        MainMod.SwsFilename = System.IO.Path.ChangeExtension(StmFilename, ".sws")

        ' Path.ChangeExtension replaces only the final extension, so the project is later saved
        ' beside the imported file under a .sws name.
        MainMod.SwsFilePath = System.IO.Path.ChangeExtension(StmFilePath, ".sws")

        ' The save flag is cleared even though data was loaded.
        MainMod.INeedSaved.ProjectFile = False
        System.Windows.Input.Mouse.OverrideCursor = Nothing
        MainMod.Msg = Line & " was imported successfully." & vbCr & "Please review Settings and IDF Curves before proceeding."
        MessageBox.Show(MainMod.Msg, "Import Successfull!", System.Windows.MessageBoxButton.OK, MessageBoxImage.Asterisk)
        ' All canvas edit, drag and pan modes are cleared before DrawingExtents is called, so no
        ' mouse mode that was active before the import carries over.
        ImMoving = False
        ImAddingLines = False
        ImAddingDrainArea = False
        ImAddingTextBox = False
        ImAddingChannel = False
        ImEditingText = False
        IsDragging = False
        IsPanning = False
        ImEditing = False
        Canvas1.Cursor = Cursors.Arrow
        DrawingExtents()
        ' The label, selected label and line indexes are reset to 0 so that no selection refers to
        ' the replaced data.
        MainMod.LabelNo = 0
        MainMod.SelectedLabelNo = 0
        MainMod.LineNo = 0
        Exit Sub

    End Sub


End Class
