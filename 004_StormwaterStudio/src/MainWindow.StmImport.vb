' Imports a storm sewer project from an .stm text file into the window's shared per-line arrays.
' It also exports a named results grid and handles two lock checkboxes and the status-bar title.
' OpenSTMFile reads the file strictly in order through a VB file number, so every read or skipped
' line must match the file's layout; most value lines are "label,value" pairs read through
' GetStmVal. The header line chooses the path: the version year, a Hydraflow or other format, or a
' hand-off to OpenSTM2005. Every abort clears the title and counters. A successful import sets the
' .sws names, ends all editing modes and recomputes the drawing extents.
Imports System
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' Reads the whole .stm file in one pass and fills index 1 to LastLineNo of the line arrays.
    ''' Any read or conversion failure ends in the Catch block.
    ''' </summary>
    Sub OpenSTMFile()
        Dim INFile As Integer
        Dim teststr As String = ""
        Dim ReadVersion = True, SheetNo As Integer = 0
        Dim tmpOutputUnits As Boolean = GoMetric
        ' These start at False and 0 for each import and keep those values unless the header line
        ' sets them.
        Hydraflow = False : C3DSTMFileVersion = 0


        Try
            INFile = FreeFile()
            FileOpen(INFile, StmFilePath, OpenMode.Input)
            teststr = LineInput(INFile) '                                          Get Version 
            ' The loop tests the numbers 2009 through 2028, because DetectStr is incremented
            ' before each test, so 2008 itself is never matched. For a header containing 2012,
            ' C3DSTMFileVersion becomes 2012 and every later "> 2011" check reads the extra lines.
            ' A header matching none of these numbers leaves the version at 0.
            Dim DetectStr As Integer = CInt("2008")
            For CursorX = 1 To 20
                DetectStr = DetectStr + 1
                If teststr.Contains(DetectStr.ToString) Then
                    C3DSTMFileVersion = DetectStr
                    Exit For
                End If
            Next
            ImportIDFCurves = False
            ' The two specific Hydraflow headers are tested before the generic "Hydraflow" test,
            ' so only other Hydraflow headers get the "too old" message.
            If teststr.Contains("Hydraflow Storm Sewers 2008") Then
                Hydraflow = True
                ImportIDFCurves = True
            ElseIf teststr.Contains("Hydraflow Storm Sewers 2005") Then
                ' OpenSTM2005 receives the open file number, positioned just after the header
                ' line. Exit Sub inside the Try still runs the Finally block, which closes the
                ' file once that routine returns. It also skips the state reset at the end of this
                ' routine.
                OpenSTM2005(INFile) : Exit Sub
            ElseIf teststr.Contains("Hydraflow") Then
                Msg = "Unable to open. File version is too old." & Chr(13)
                Msg &= "Must be >= v2005."
                MessageBox.Show(Msg, "Open .stm file", MessageBoxButton.OK, MessageBoxImage.Information)
                FileClose(INFile)
                INeedSaved.ProjectFile = False
                Exit Sub
            ElseIf teststr.Contains("Storm Sewers for Auto") Then
                Hydraflow = False
            Else
                Msg = "Unable to open. Invalid .stm file."
                MessageBox.Show(Msg, "Open .stm file", MessageBoxButton.OK, MessageBoxImage.Information)
                FileClose(INFile)
                INeedSaved.ProjectFile = False
                Exit Sub
            End If

            ' The title is the second comma field of the line, with double quotes removed.
            ProjTitle = GetStmVal(LineInput(INFile)).Replace(Chr(34), "") '               Get Title


            ' A units field containing TRUE means metric, and anything else means U.S. Customary.
            ' The file's units must equal the current GoMetric setting, because nothing is
            ' converted.
            If GetStmVal(LineInput(INFile)).Contains("TRUE") Then '                    Get Units
                tmpOutputUnits = True '                                                    Metric
            Else
                tmpOutputUnits = False '                                                   Imperial
            End If
            If tmpOutputUnits <> GoMetric Then
                If tmpOutputUnits = False Then
                    Msg = "The units of this file are in U.S. Customary"
                    Msg &= Chr(13) & "Please reset your System Units to U.S. Customary before opening."
                ElseIf tmpOutputUnits = ReadVersion Then
                    Msg = "The units of this file are in Metric."
                    Msg &= Chr(13) & "Please reset your System Units to Metric before opening."
                End If
                MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                FileClose(INFile) : ProjTitle = ""
                INeedSaved.ProjectFile = False : SwsFilename = ""
                Exit Sub
            End If


            ' The wait cursor set here is cleared on every later exit: the limit abort, the Catch
            ' block and the normal end.
            Mouse.OverrideCursor = Cursors.Wait
            LastLineNo = CInt(GetStmVal(LineInput(INFile))) '                          HOW MANY LINES IN THIS FILE

            ' A count equal to Max is rejected as well. The message depends only on the
            ' registration setting.
            If LastLineNo >= Max Then
                If My.Settings.IsReg = False Then
                    Msg = "This file contains " & LastLineNo.ToString & " Lines." & Chr(13)
                    Msg &= "Trial verison is limited to " & Max.ToString & "."
                Else
                    Msg = "Number of Lines cannot exceed " & Format(Max, "##0")
                End If
                MessageBox.Show(Msg, "Open File Error", MessageBoxButton.OK, MessageBoxImage.Information)
                FileClose(INFile) : ProjTitle = ""
                INeedSaved.ProjectFile = False : SwsFilename = ""
                Mouse.OverrideCursor = Nothing : LastLineNo = 0
                Exit Sub
            End If


            ' From here the reader skips a fixed block of 31 lines, or 32 when the optional "Allow
            ' Supercritical" line is present. Each skipped line must still be read so the line
            ' records start in the right place.
            For CursorX = 1 To 17 '  Skip Summary Table  '                          Skip Summary Table
                teststr = LineInput(INFile)
            Next
            teststr = LineInput(INFile) '                                              Skip Alloe...
            teststr = LineInput(INFile) '                                              Skip Group...
            teststr = LineInput(INFile) '                                              Skip Prime...
            teststr = LineInput(INFile) '                                              Table (Head Loss...
            teststr = LineInput(INFile) '                                              Group 4 (Minor...
            teststr = LineInput(INFile) '                                              Group 11 (System...
            teststr = LineInput(INFile) '                                              Group 9 (Backwater...
            ' The eighth line after the summary is either "Allow Supercritical", followed by one
            ' more group line, or already the next group line. Reading one extra line only in the
            ' first case keeps the six reads that follow aligned.
            teststr = LineInput(INFile) '                                     Skip Allow... Or Group...
            If teststr.Contains("Allow Supercritical") Then
                teststr = LineInput(INFile) '                                              Group...
            Else
                'Group 11 (System...
            End If
            teststr = LineInput(INFile) '                                              Group 6 (IDF...
            teststr = LineInput(INFile) '                                              Skip Dsgn. Freq....
            teststr = LineInput(INFile) '                                              Group 7 (Spread...
            teststr = LineInput(INFile) '                                              Group 100...
            teststr = LineInput(INFile) '                                              Group 8 (Junction...
            teststr = LineInput(INFile) '                                              Skip Table (Junction...


            ReadVersion = False '  With C3D2011 skip an extra Lid line
            If C3DSTMFileVersion > 2011 Then '                                        C3D2011 includes an additional line here
                teststr = GetStmVal(LineInput(INFile)).Replace(Chr(34), "") '              Get Title     
                If teststr = "1" Then
                    ReadVersion = True
                Else
                    ReadVersion = False
                    If ProjTitle = "" Then ProjTitle = teststr
                End If
            End If


            ' Each pass reads one full line record into index CursorX, so records must appear in
            ' the file in order 1, 2, 3 and so on.
            For CursorX = 1 To LastLineNo '                                         Get Storm Sewer Lines
                If ReadVersion And CursorX = 1 Then
                    ReadVersion = False
                Else

                    teststr = GetStmVal(LineInput(INFile)).Replace(Chr(34), "") '      GET REFERENCE NUMBER
                    ' In a file above 2011, a reference number that differs from the loop index
                    ' means the line just read was an extra line, so one more line is consumed
                    ' without being checked. For example, at CursorX = 3 a value of 0 triggers
                    ' that extra read.
                    If Val(teststr) <> CursorX And C3DSTMFileVersion > 2011 Then teststr = LineInput(INFile)
                End If

                LId(CursorX) = GetStmVal(LineInput(INFile)).Replace(Chr(34), "") '           LINE ID
                DnsLn(CursorX) = CInt(GetStmVal(LineInput(INFile))) '                        DOWNSLOPE NUMBER
                teststr = LineInput(INFile) '                                          COORDINATES (upstream)
                ' Coordinate lines are split raw: the third and fourth comma fields are x and y.
                ' Val returns 0 for non-numeric text instead of throwing.
                Dim ar() As String = teststr.Split(New Char() {CChar(",")}) '          UPSTREAM COORDS
                ReachStartXs(CursorX) = Val(ar(2)) : YcrdD(CursorX) = Val(ar(3))
                teststr = LineInput(INFile) '                                          COORDINATES (downstream)
                Dim xr() As String = teststr.Split(New Char() {CChar(",")}) '          DOWNSTREAM COORDS
                ReachEndXs(CursorX) = Val(xr(2)) : Ycrd(CursorX) = Val(xr(3))
                Ang(CursorX) = GetStmVal(LineInput(INFile)) '                                Angle
                Bearing(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                      Bearing

                DQ(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                           Add DESIGN FLOW
                ' These three values are not kept, but the lines must be read to stay aligned with
                ' the record.
                teststr = LineInput(INFile) '                                          SKIP REFERENCE NUMBER
                teststr = LineInput(INFile) '                                          SKIP REFERENCE ELEVATION
                teststr = LineInput(INFile) '                                          SKIP Allow Pressure

                Area(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                         AREA
                RC(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                           Add RUNOFF COEFFICIENT
                InTm(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                          INITIAL TIME OF CONCENTRATION
                ReachLengths(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                 REFERENCE LENGTH COEFF.
                InvD(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                         DOWNSTREAM INVERT ELEVATION
                SLInv(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                        SUMP LINE INVERT ELEVATION
                InvU(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                         UPSTREAM INVERT ELEVATION
                PRise(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                        PIPE RISE (Dia)
                PSpan(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                        PIPE SPAN (W)
                BaseNodeCount(CursorX) = CInt(GetStmVal(LineInput(INFile))) '                NUMBER OF BARRELS
                ' The barrel count is capped at 4, so a file value of 6 is stored as 4.
                If BaseNodeCount(CursorX) > 4 Then BaseNodeCount(CursorX) = 4
                ManningN(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                     Vert or Circ.

                ' Unrecognised conduit text falls back to type 0, the same as "Cir".
                teststr = GetStmVal(LineInput(INFile)).Replace(Chr(34), "") '      CONDUIT TYPE
                Select Case teststr
                    Case "Cir"
                        LType(CursorX) = 0
                    Case "Ell"
                        LType(CursorX) = 1
                    Case "Box"
                        LType(CursorX) = 2
                    Case Else
                        LType(CursorX) = 0
                End Select
                ' Files above 2011 have two extra lines after the conduit type, and two more after
                ' the inlet type below.
                If C3DSTMFileVersion > 2011 Then
                    teststr = LineInput(INFile) : teststr = LineInput(INFile) '            DSN ONLY
                End If
                teststr = LineInput(INFile) '                                          TAILWATER CONTROL?
                GroundElevationDown(CursorX) = CSng(GetStmVal(LineInput(INFile))) '          Add GUTTER DEPTH

                EndElevations(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                Add GUTTER EFFICIENCY
                Inltype(CursorX) = Val(GetStmVal(LineInput(INFile))) '                       INLET TYPE
                ' Remaps the file's inlet codes: 4 to 6, 5 to 7, 6 to 8, 7 to 4 and 8 to 5. Codes
                ' 0 to 3 and any value outside 0 to 8 are kept as read.
                Select Case Inltype(CursorX)
                    Case 0, 1, 2, 3 : '                                                    Leave as they are
                    Case 4 : Inltype(CursorX) = 6
                    Case 5 : Inltype(CursorX) = 7
                    Case 6 : Inltype(CursorX) = 8
                    Case 7 : Inltype(CursorX) = 4
                    Case 8 : Inltype(CursorX) = 5
                End Select
                If C3DSTMFileVersion > 2011 Then
                    teststr = LineInput(INFile) : teststr = LineInput(INFile) '            DSN ONLY
                End If
                teststr = LineInput(INFile) '                                          SKIP AREA (sump)???
                ' This line is taken whole, not through GetStmVal, so the stored method is the
                ' full line with quotes removed.
                TcMethod(CursorX) = LineInput(INFile).Replace(Chr(34), "") '                 TIME OF CONC. METHOD

                ' Three columns of 12 lines each, 36 lines per record, parsed with CSng directly.
                ' These lines therefore hold bare values with no "label," prefix, and a labelled
                ' line here would throw and end the import.
                For ColumnIndex = 1 To 3 '                                                 SURFACE HEADER
                    SheetNv(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                              SHEET FLOW n
                    SheetFl(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                              SHEET FLOW LENGTH
                    SheetPrecip(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                          2-YEAR, 24-HR STORM (Precip)
                    SheetSlope(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                           SLOPE
                    ShallowFl(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                            SHALLOW FLOW LENGTH
                    ShallowSlope(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                         SLOPE
                    ShallowSurface(CursorX, ColumnIndex) = LineInput(INFile).Replace(Chr(34), "") '            SURFACE
                    ChannelArea(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                          AREA
                    ChannelWp(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                            WETTED PERIMETER
                    ChannelSlope(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                         SLOPE
                    ChannelNv(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                            MANNING'S n
                    ChannelFl(CursorX, ColumnIndex) = CSng(LineInput(INFile)) '                            FLOW LENGTH
                Next

                teststr = LineInput(INFile) '                                          COMMON DATA HEADER
                teststr = LineInput(INFile) '                                          Y/N
                teststr = LineInput(INFile) '                                          SKIP TW ELEVATION?

                ' Only files that are not Hydraflow have these five station lines, so Hydraflow
                ' files skip them.
                If Hydraflow = False Then
                    'TAILWATER DEPTH
                    teststr = LineInput(INFile) '                                SKIP   STATION DATA HEADER
                    teststr = LineInput(INFile) '                                SKIP   UPSTREAM
                    teststr = LineInput(INFile) '                                SKIP   DOWNSTREAM
                    teststr = LineInput(INFile) '                                SKIP   DISTANCE
                    teststr = LineInput(INFile) '                                SKIP   ELEVATION
                End If


                '  INLET DATA HEADER BELOW  '                                                Inlet Data
                DnInl(CursorX) = CInt(GetStmVal(LineInput(INFile))) '                            DOWNSTREAM MANHOLE NUMBER (ABOVE)
                ' The inlet group runs for 15 values, from DnInl through GutterNv, followed by
                ' four street lines that are read and discarded.
                InL(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                              INLET LENGTH
                InTh(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                             THETA
                GArea(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                            GRATE AREA
                GtW(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                              GRATE WIDTH
                GtL(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                              GRATE LENGTH
                InlCap(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                           INLET CAPTURE CAPACITY
                InGw(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                             GUTTER WIDTH
                InGs(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                             GUTTER SLOPE
                InSw(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                             STREET WIDTH
                InSx(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                             SIDE SLOPE
                InlSag(CursorX) = CInt(GetStmVal(LineInput(INFile))) '                           INLET SAG
                InLid(CursorX) = GetStmVal(LineInput(INFile)).Replace(Chr(34), "") '         STRUCTURE ID
                DepInl(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                           DEPRESSION INLET DEPTH
                GutterNv(CursorX) = CSng(GetStmVal(LineInput(INFile))) '                         GUTTER n
                ' These four skipped lines close the record, so the next pass starts at the
                ' reference number line.
                teststr = LineInput(INFile) '                                              STREET SHAPE
                teststr = LineInput(INFile) '                                              STREET SLOPE
                teststr = LineInput(INFile) '                                              SOUTH CROSS SLOPE
                teststr = LineInput(INFile) '                                              CROSS SLOPE
            Next CursorX '                                                          Increment to next line

            ' The IDF block is read only for Hydraflow 2008 headers. In all other formats, reading
            ' stops after the last line record.
            If ImportIDFCurves Then '                                               Import IDF Curves
                ' CursorX is reused as the number of entries to skip, each 11 lines long. A count
                ' of 3 skips 33 lines.
                CursorX = CInt(LineInput(INFile))
                For ColumnIndex = 1 To CursorX
                    teststr = LineInput(INFile)
                    teststr = LineInput(INFile)
                    teststr = LineInput(INFile)
                    teststr = LineInput(INFile)
                    teststr = LineInput(INFile)
                    teststr = LineInput(INFile)
                    teststr = LineInput(INFile)
                    teststr = LineInput(INFile)
                    teststr = LineInput(INFile)
                    teststr = LineInput(INFile)
                    teststr = LineInput(INFile)
                Next
                teststr = LineInput(INFile)
                IdfType = LineInput(INFile).Replace(Chr(34), "")
                ' Only the exact text FHA selects method 4. Any other text, including an empty
                ' line, selects 5.
                If IdfType = "FHA" Then
                    IDFDevMethod = 4
                Else
                    IDFDevMethod = 5
                End If
                ' CurveCount comes from existing state, not from this file. The arrays are sized
                ' from it and indices 1 to CurveCount are used, with every factor reset to 1.
                ReDim Coefficients(CurveCount)
                For CursorX = 1 To CurveCount
                    Coefficients(CursorX) = 1
                Next
                'never put stm calibration coeff's in sws file
                ReDim CoeffB(CurveCount), CoeffD(CurveCount), CoeffE(CurveCount), CoeffF(CurveCount), Min5(CurveCount), Min15(CurveCount), Min30(CurveCount), Min60(CurveCount)
                ' Each of the four coefficient lines is comma-separated, and field k-1 goes to
                ' index k. With CurveCount 3, fields 0, 1 and 2 fill indices 1, 2 and 3.
                teststr = LineInput(INFile)
                Dim br() As String = teststr.Split(New Char() {CChar(",")})
                For CursorX = 1 To CurveCount : CoeffB(CursorX) = Val(br(CursorX - 1)) : Next
                teststr = LineInput(INFile)
                Dim dr() As String = teststr.Split(New Char() {CChar(",")})
                For CursorX = 1 To CurveCount : CoeffD(CursorX) = Val(dr(CursorX - 1)) : Next
                teststr = LineInput(INFile)
                Dim er() As String = teststr.Split(New Char() {CChar(",")})
                For CursorX = 1 To CurveCount : CoeffE(CursorX) = Val(er(CursorX - 1)) : Next
                teststr = LineInput(INFile)
                Dim fr() As String = teststr.Split(New Char() {CChar(",")})
                For CursorX = 1 To CurveCount : CoeffF(CursorX) = Val(fr(CursorX - 1)) : Next
                ' Eight rows follow, each holding four comma-separated values that are stored at
                ' that row's index in the four duration arrays.
                For CursorX = 1 To 8
                    teststr = LineInput(INFile)
                    Dim ar() As String = teststr.Split(New Char() {CChar(",")})
                    Min5(CursorX) = Val(ar(0))
                    Min15(CursorX) = Val(ar(1))
                    Min30(CursorX) = Val(ar(2))
                    Min60(CursorX) = Val(ar(3))
                Next
                ' The last line read is the IDF file name, with quotes stripped.
                IdfFilename = LineInput(INFile).Replace(Chr(34), "")
            End If

            FileClose(INFile)

            ' teststr keeps the imported .stm name for the success message.
            teststr = StmFilename
            ' Only the extension is changed, whatever its case.
            SwsFilename = System.IO.Path.ChangeExtension(StmFilename, ".sws")
            SwsFilePath = System.IO.Path.ChangeExtension(StmFilePath, ".sws")
            ' The message reports success but keeps the Settings and IDF values for the user to
            ' check.
            Msg = teststr & " was imported successfully." & Chr(13)
            Msg &= "Please review Settings and IDF Curves before proceeding."
            MessageBox.Show(Msg, "Import Successfull!", MessageBoxButton.OK)

        Catch ex As Exception
            ' Any failure reaches here, such as a line without a comma field or text that CSng or
            ' CInt cannot convert. LastLineNo is reset to 0, so no partly read records count as
            ' lines. Exit Sub skips the final reset block, but Finally still closes the file.
            Mouse.OverrideCursor = Nothing
            Msg = "There was a problem opening this stm file."

            MessageBox.Show(Msg, "Import File", MessageBoxButton.OK, MessageBoxImage.Error)
            FileClose(INFile) : Canvas1.Cursor = Cursors.Arrow
            LastLineNo = 0 : ProjTitle = ""
            Exit Sub
        Finally
            FileClose(INFile)
        End Try

        ' Reached only after a successful import. The project is marked as not needing a save, and
        ' every editing mode ends so the canvas starts idle.
        INeedSaved.ProjectFile = False
        Mouse.OverrideCursor = Nothing
        ImMoving = False : ImAddingLines = False : ImAddingDrainArea = False
        ImAddingTextBox = False : ImAddingChannel = False : ImEditingText = False
        IsDragging = False : IsPanning = False : ImEditing = False : Canvas1.Cursor = Cursors.Arrow
        ' The extents are recomputed from the imported lines before the label, selection and line
        ' counters are cleared.
        DrawingExtents()
        'envelope of existing shapes
        LabelNo = 0 : SelectedLabelNo = 0 : LineNo = 0
    End Sub
    ''' <summary>
    ''' Returns the second comma field unchanged. For "Line ID,"A-1"" it returns the quoted text,
    ''' which callers strip themselves. Fields after the second are ignored, and a line with no
    ''' comma throws IndexOutOfRangeException.
    ''' </summary>
    Function GetStmVal(ByVal var As String) As String
        Dim ar() As String = var.Split(New Char() {CChar(",")})
        Return ar(1)
    End Function
    ''' <summary>
    ''' The return type is String, so the Boolean result comes back as the text "True" or "False".
    ''' </summary>
    Function GetStmBool(ByVal txt As String) As String
        If txt.Contains("TRUE") Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub BtnExportResults_Click(sender As Object, e As RoutedEventArgs) Handles BtnExportResults.Click
        ' The grid is found by its element name, so the same routine can export any grid
        ' registered under a name.
        ExportGrid("ResultsGrid")
    End Sub

    Sub ExportGrid(ByVal Gridname As String)

        ' FindName searches PrimaryGrid's name scope, and the result is assigned to a C1FlexGrid
        ' variable.
        Dim fname As C1FlexGrid
        fname = PrimaryGrid.FindName(Gridname)

        'Create a SaveFileDialog to request a path and file name to save to.
        Dim saveFile1 As New SaveFileDialog()

        'Initialize the SaveFileDialog to specify the file types.
        saveFile1.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"

        'Determine whether the user selected a file name from the saveFileDialog.
        If saveFile1.ShowDialog() Then
            ' Save file. Which format to use depends on file's extension.
            Using stream As Stream = saveFile1.OpenFile()
                ' The format depends only on the typed extension, in any case. Any other ending
                ' is saved as HTML.
                If saveFile1.SafeFileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                    fname.Save(stream, FileFormat.Csv)
                ElseIf saveFile1.SafeFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then
                    fname.Save(stream, FileFormat.Text)
                Else
                    fname.Save(stream, FileFormat.Html)
                End If
            End Using
        End If

    End Sub
    '''''''''''''''''''''''''' END "EXPORT GRID" CODE """""""""""""""""""""""


    Private Sub LockAnglesChk_Click(sender As Object, e As RoutedEventArgs) Handles LockAnglesChk.Click
        ' IsChecked is a nullable Boolean, and its value is copied into AngleLock on every click.
        AngleLock = LockAnglesChk.IsChecked
    End Sub

    Private Sub LockJunctChk_Click(sender As Object, e As RoutedEventArgs) Handles LockJunctChk.Click
        ManholeLock = LockJunctChk.IsChecked
    End Sub

    ''' <summary>
    ''' Every edit of the status-bar text replaces ProjTitle and refreshes the window title.
    ''' </summary>
    Private Sub StatusBarProjTitle_TextChanged(sender As Object, e As TextChangedEventArgs) Handles StatusBarProjTitle.TextChanged
        ProjTitle = StatusBarProjTitle.Text
        SetWindowTitle()
    End Sub

End Class
