' Saves the whole project as a plain-text file, one value per line, in a fixed order: header,
' channels, weirs, orifices, inlets, hydrographs, precipitation, IDF data, the selected tab,
' weighted-volume flags and retention ponds. Most values carry no label, so the order of the
' WriteLine calls is itself the file layout, and any change to it changes the format. Some blocks
' appear only for certain method or type values, so the line count depends on the data. The loop
' counters SharedIndex and SecondaryIndex are not declared in this method, and its loops overwrite
' them. After a complete write it refreshes the recent-file list and window title and clears
' INeedSaved; on failure it reports the error and leaves the project marked unsaved.
Imports System.Globalization
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '=================================================================
    Public Sub SaveProjectFile()
        ' The target path is taken from STXFilePath as it stands and is not checked here, so it
        ' must be set before this is called.
        Dim filename As String = STXFilePath
        Dim iCurrentTask As Integer
        ' Reused as the repeat count for both the user-defined flow tables (MaxUserQs) and the
        ' section point table (MaxUserPts).
        Dim MaxPts As Integer
        Dim idf1 As String
        Dim idf2 As String

        ' The wait cursor is cleared on both exits: in the Catch on failure and after the Try on
        ' success.
        Mouse.OverrideCursor = Cursors.Wait
        Try
            ' Passing False for append truncates an existing file first. If an exception occurs
            ' partway through, the Using still disposes the writer, and the file keeps only the
            ' lines written before the failure.
            Using outputFile As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(filename, False) 'False = overwrite
                ' The first line holds a fixed title plus AppVersion, so the file records which
                ' build wrote it.
                outputFile.WriteLine("Studio Express Project File " & AppVersion)
                outputFile.WriteLine(ProjTitle)
                ' GoMetric is written in its default text form, like every other non-string value
                ' in this method except the IDF rows.
                outputFile.WriteLine(GoMetric)

                '========================================================================
                'WRITE CHANNEL DATA
                For SharedIndex = 1 To Max
                    ' Every slot from 1 to Max gets a block, used or not, so the number of channel
                    ' blocks depends only on Max. Format with "0" writes the plain integer, for
                    ' example "Channel 12".
                    outputFile.WriteLine("Channel " & Format(SharedIndex, "0"))
                    outputFile.WriteLine(ChId(SharedIndex))
                    outputFile.WriteLine(ChType(SharedIndex))
                    outputFile.WriteLine(ChBWidth(SharedIndex))
                    outputFile.WriteLine(SideSlopeL(SharedIndex))
                    outputFile.WriteLine(SideSlopeR(SharedIndex))
                    outputFile.WriteLine(ChDepthDia(SharedIndex))
                    outputFile.WriteLine(ChSlinv(SharedIndex))
                    outputFile.WriteLine(ChInvEl(SharedIndex))
                    outputFile.WriteLine(ChNvc(SharedIndex))
                    outputFile.WriteLine(ChMethod(SharedIndex))
                    outputFile.WriteLine(ChQMin(SharedIndex))
                    outputFile.WriteLine(ChQMax(SharedIndex))
                    outputFile.WriteLine(ChQIncr(SharedIndex))
                    outputFile.WriteLine(ChKnownD(SharedIndex))
                    ' Only method 3 adds a marker line and a table of user flows. For example, if
                    ' MaxUserQs is 10, that adds 1 + 20 lines (ID then value for each row), and
                    ' other methods add nothing.
                    If ChMethod(SharedIndex) = 3 Then
                        outputFile.WriteLine("User-Defined Qs")
                        MaxPts = MaxUserQs
                        For SecondaryIndex = 1 To MaxPts
                            outputFile.WriteLine(ChUserQsID(SecondaryIndex, SharedIndex))
                            outputFile.WriteLine(ChUserQs(SecondaryIndex, SharedIndex))
                        Next
                    End If
                    ' Types up to 5 also get a section table of MaxUserPts rows: station (StaEl
                    ' index 0), elevation (index 1) and the ChUNvc value. When both conditions
                    ' hold, the user-flow table comes before the section table.
                    If ChType(SharedIndex) <= 5 Then
                        outputFile.WriteLine("Open Channel Section Sta/Elev")
                        MaxPts = MaxUserPts
                        For SecondaryIndex = 1 To MaxPts
                            outputFile.WriteLine(StaEl(SecondaryIndex, 0, SharedIndex))
                            outputFile.WriteLine(StaEl(SecondaryIndex, 1, SharedIndex))
                            outputFile.WriteLine(ChUNvc(SecondaryIndex, SharedIndex))
                        Next
                    End If
                Next

                '========================================================================
                'WRITE WEIR DATA
                For SharedIndex = 1 To Max
                    ' Weir blocks follow the channel pattern, with all slots 1 to Max written and
                    ' user flows added only when WrMethod is 3, but they have no section table.
                    outputFile.WriteLine("Weir " & Format(SharedIndex, "0"))
                    outputFile.WriteLine(WrId(SharedIndex))
                    outputFile.WriteLine(WrType(SharedIndex))
                    outputFile.WriteLine(WrCrestLen(SharedIndex))
                    outputFile.WriteLine(WrDepthDia(SharedIndex))
                    outputFile.WriteLine(WrSideSlope(SharedIndex))
                    outputFile.WriteLine(WrAngle(SharedIndex))
                    outputFile.WriteLine(WrCoeff(SharedIndex))
                    outputFile.WriteLine(WrCrestEl(SharedIndex))
                    outputFile.WriteLine(WrLenX(SharedIndex))
                    outputFile.WriteLine(WrCrestElUp(SharedIndex))
                    outputFile.WriteLine(WrTw(SharedIndex))
                    outputFile.WriteLine(WryMinAdjust(SharedIndex))
                    outputFile.WriteLine(WrMethod(SharedIndex))
                    outputFile.WriteLine(WrQMin(SharedIndex))
                    outputFile.WriteLine(WrQMax(SharedIndex))
                    outputFile.WriteLine(WrQIncr(SharedIndex))
                    outputFile.WriteLine(WrKnownD(SharedIndex))
                    ' The table always holds MaxUserQs rows, whatever number of them the user
                    ' actually filled in.
                    If WrMethod(SharedIndex) = 3 Then
                        outputFile.WriteLine("User-Defined Qs")
                        MaxPts = MaxUserQs
                        For SecondaryIndex = 1 To MaxPts
                            outputFile.WriteLine(WrUserQsID(SecondaryIndex, SharedIndex))
                            outputFile.WriteLine(WrUserQs(SecondaryIndex, SharedIndex))
                        Next
                    End If
                Next


                '========================================================================
                'WRITE ORIFICE DATA
                For SharedIndex = 1 To Max
                    ' Orifice blocks use the same fixed-fields-then-optional-user-flows pattern,
                    ' again triggered by method 3.
                    outputFile.WriteLine("Orifice " & Format(SharedIndex, "0"))
                    outputFile.WriteLine(OrId(SharedIndex))
                    outputFile.WriteLine(OrType(SharedIndex))
                    outputFile.WriteLine(OrDia(SharedIndex))
                    outputFile.WriteLine(OrSpan(SharedIndex))
                    outputFile.WriteLine(OrHoles(SharedIndex))
                    outputFile.WriteLine(OrHt(SharedIndex))
                    outputFile.WriteLine(OrElev(SharedIndex))
                    outputFile.WriteLine(OrMaxHd(SharedIndex))
                    outputFile.WriteLine(OrCoeff(SharedIndex))
                    outputFile.WriteLine(OrTw(SharedIndex))
                    outputFile.WriteLine(OryMinAdjust(SharedIndex))
                    outputFile.WriteLine(OrMethod(SharedIndex))
                    outputFile.WriteLine(OrQMin(SharedIndex))
                    outputFile.WriteLine(OrQMax(SharedIndex))
                    outputFile.WriteLine(OrQIncr(SharedIndex))
                    outputFile.WriteLine(OrKnownD(SharedIndex))
                    If OrMethod(SharedIndex) = 3 Then
                        outputFile.WriteLine("User-Defined Qs")
                        MaxPts = MaxUserQs
                        For SecondaryIndex = 1 To MaxPts
                            outputFile.WriteLine(OrUserQsID(SecondaryIndex, SharedIndex))
                            outputFile.WriteLine(OrUserQs(SecondaryIndex, SharedIndex))
                        Next
                    End If
                Next

                '========================================================================
                'WRITE INLET DATA
                For SharedIndex = 1 To Max
                    ' Inlet blocks differ from the others: there is no known-depth field after
                    ' QIncr, and the user-flow table is triggered by method 2, not 3.
                    outputFile.WriteLine("Inlet " & Format(SharedIndex, "0"))
                    outputFile.WriteLine(InId(SharedIndex))
                    outputFile.WriteLine(Inltype(SharedIndex))
                    outputFile.WriteLine(InL(SharedIndex))
                    outputFile.WriteLine(InGs(SharedIndex))
                    outputFile.WriteLine(InSw(SharedIndex))
                    outputFile.WriteLine(InSx(SharedIndex))
                    outputFile.WriteLine(InTh(SharedIndex))
                    outputFile.WriteLine(InGw(SharedIndex))
                    outputFile.WriteLine(GArea(SharedIndex))
                    outputFile.WriteLine(GtL(SharedIndex))
                    outputFile.WriteLine(GtW(SharedIndex))
                    outputFile.WriteLine(InlSag(SharedIndex))
                    outputFile.WriteLine(DepInl(SharedIndex))
                    outputFile.WriteLine(GutterNv(SharedIndex))
                    outputFile.WriteLine(Clog(SharedIndex))
                    outputFile.WriteLine(InMethod(SharedIndex))
                    outputFile.WriteLine(InQMin(SharedIndex))
                    outputFile.WriteLine(InQMax(SharedIndex))
                    outputFile.WriteLine(InQIncr(SharedIndex))
                    ' The test here is method 2, so code that reads these blocks back must use the
                    ' same value, not the 3 used in the other sections.
                    If InMethod(SharedIndex) = 2 Then
                        outputFile.WriteLine("User-Defined Qs")
                        MaxPts = MaxUserQs
                        For SecondaryIndex = 1 To MaxPts
                            outputFile.WriteLine(InUserQsID(SecondaryIndex, SharedIndex))
                            outputFile.WriteLine(InUserQs(SecondaryIndex, SharedIndex))
                        Next
                    End If
                Next

                '========================================================================
                'WRITE HYDROGRAPH DATA
                For SharedIndex = 1 To Max
                    ' Hydrograph blocks write the type before the ID, the reverse of the channel,
                    ' weir, orifice and inlet sections.
                    outputFile.WriteLine("Hydrograph " & Format(SharedIndex, "0"))
                    outputFile.WriteLine(HydType(SharedIndex))
                    outputFile.WriteLine(HyId(SharedIndex))
                    outputFile.WriteLine(DArea(SharedIndex))
                    outputFile.WriteLine(RunoffCoefficients(SharedIndex))
                    outputFile.WriteLine(TcMethod(SharedIndex))
                    outputFile.WriteLine(BasinStorage(SharedIndex))
                    outputFile.WriteLine(HydrographLength(SharedIndex))
                    outputFile.WriteLine(TimeOfConcentration(SharedIndex))
                    outputFile.WriteLine(RtnPd(SharedIndex))
                    outputFile.WriteLine(QT(SharedIndex))
                    outputFile.WriteLine(MRSDF(SharedIndex))

                    ' Each hydrograph always gets MaxComposite rows of area, coefficient and
                    ' description. These arrays are indexed slot first and row second, the
                    ' opposite order from the user-flow tables above.
                    For SecondaryIndex = 1 To MaxComposite
                        outputFile.WriteLine(CompA(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(CompC(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(CompDesc(SharedIndex, SecondaryIndex))
                    Next

                    ' After the marker come exactly three segment rows of 13 values each (five
                    ' sheet, three shallow, five channel fields), so each hydrograph adds 39 lines
                    ' here.
                    outputFile.WriteLine("TR55 Tc =========================")
                    For SecondaryIndex = 1 To 3
                        'TR-55 Tc
                        outputFile.WriteLine(SheetDescr(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(SheetNv(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(SheetFl(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(SheetPrecip(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(SheetSlope(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(ShallowFl(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(ShallowSlope(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(ShallowSurface(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(ChannelArea(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(ChannelWp(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(ChannelSlope(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(ChannelNv(SharedIndex, SecondaryIndex))
                        outputFile.WriteLine(ChannelFl(SharedIndex, SecondaryIndex))
                    Next
                Next

                '========================================================================
                'WRITE PRECIPITATION DATA
                outputFile.WriteLine("Studio Express Precipitation Data")
                ' The precipitation source file name and path are stored as text, and this method
                ' does not check them.
                outputFile.WriteLine(PrecipFilename)
                outputFile.WriteLine(PrecipFilePath)

                ' For each storm from 1 to NoStorms: name, duration and active flag, then Idf
                ' pairs of an ActiveP value and that storm's precipitation value.
                For SecondaryIndex = 1 To NoStorms
                    outputFile.WriteLine(DistName(SecondaryIndex))
                    outputFile.WriteLine(StmDur(SecondaryIndex))
                    outputFile.WriteLine(ActiveStorm(SecondaryIndex))
                    For SharedIndex = 1 To Idf
                        'PROBABLY ONLY WORKS IF ALL STORMS HAVE O(N) DATA!
                        outputFile.WriteLine(ActiveP(SharedIndex))
                        outputFile.WriteLine(Precip(SecondaryIndex, SharedIndex))
                    Next
                Next

                ' This IDF section follows the precipitation section directly with no separator
                ' beyond this marker line.
                outputFile.WriteLine("Studio Express IDF Data")
                outputFile.WriteLine(IdfFilename)
                outputFile.WriteLine(IDFFilePath)
                outputFile.WriteLine(IDFDevMethod)
                outputFile.WriteLine(IdfType)
                outputFile.WriteLine(IDFChartTitle)

                ' The two explanatory lines are written only when IdfType is "FHA" or "Poly". Any
                ' other value writes nothing here, so the line count of this section depends on
                ' IdfType.
                Select Case IdfType
                    Case "FHA"
                        outputFile.WriteLine("I = B/(Tc + D)^E)")
                        outputFile.WriteLine("Equation Coefficients = B, D, E, n/a")
                    Case "Poly"
                        outputFile.WriteLine("I = A + BX + CX^2 + DX^3")
                        outputFile.WriteLine("Equation Coefficients = A, B, C, D")
                End Select
                For SharedIndex = 1 To Idf
                    ' There are five comma-joined values per row: scale factor, B, D, E, F. For
                    ' example, 1, 2.5, 10, 0.8 and 0 give "1,2.5,10,0.8,0". Values use the invariant
                    ' number format.
                    idf1 = IdfScaleFactors(SharedIndex).ToString(CultureInfo.InvariantCulture) & "," & CoeffB(SharedIndex).ToString(CultureInfo.InvariantCulture) & "," & CoeffD(SharedIndex).ToString(CultureInfo.InvariantCulture) & "," & CoeffE(SharedIndex).ToString(CultureInfo.InvariantCulture) & "," & CoeffF(SharedIndex).ToString(CultureInfo.InvariantCulture)
                    outputFile.WriteLine(idf1)
                Next

                ' After this header, one row per index 1 to Idf holds four comma-joined values in
                ' the invariant number format, for example "6.2,4.1,2.9,1.8".
                outputFile.WriteLine("Intermediate Intensity Values = 5-min, 15-min, 30-min, 60-min")
                For SharedIndex = 1 To Idf
                    'User could change this after computing IDF.  So must be saved as is, so intermediate intensities are correct when file is re-opened.
                    idf2 = Min5(SharedIndex).ToString(CultureInfo.InvariantCulture) & "," & Min15(SharedIndex).ToString(CultureInfo.InvariantCulture) & "," & Min30(SharedIndex).ToString(CultureInfo.InvariantCulture) & "," & Min60(SharedIndex).ToString(CultureInfo.InvariantCulture)
                    outputFile.WriteLine(idf2)
                Next

                '========================================================================
                outputFile.WriteLine("Current Task")
                ' The selected tab index of the TabControl is zero-based and is -1 when no tab is
                ' selected, so -1 can be written here.
                iCurrentTask = MainTab.SelectedIndex
                outputFile.WriteLine(iCurrentTask)

                '========================================================================
                outputFile.WriteLine("Weighted Volume Method?")
                ' One flag per slot 1 to Max, with no per-slot marker; they follow the "Weighted
                ' Volume Method?" line directly.
                For SharedIndex = 1 To Max
                    outputFile.WriteLine(UseWeightedVol(SharedIndex))
                Next

                '========================================================================
                'WRITE Retention Pond Data
                For SharedIndex = 1 To Max
                    ' Retention pond blocks are last and have no conditional parts, so each adds
                    ' exactly 20 lines: the marker plus 19 fields.
                    outputFile.WriteLine("Retention Pond " & Format(SharedIndex, "0"))
                    outputFile.WriteLine(GwId(SharedIndex))
                    outputFile.WriteLine(GwBtmElev(SharedIndex))
                    outputFile.WriteLine(GwBtmLen(SharedIndex))
                    outputFile.WriteLine(GwBtmWid(SharedIndex))
                    outputFile.WriteLine(GwSideSlope(SharedIndex))
                    outputFile.WriteLine(GwPondDepth(SharedIndex))
                    outputFile.WriteLine(GwPondVoids(SharedIndex))
                    outputFile.WriteLine(GwSHGWElev(SharedIndex))
                    outputFile.WriteLine(GwImpElev(SharedIndex))
                    outputFile.WriteLine(GwKvs(SharedIndex))
                    outputFile.WriteLine(Gwf(SharedIndex))
                    outputFile.WriteLine(GwFS(SharedIndex))
                    outputFile.WriteLine(GwKh(SharedIndex))
                    outputFile.WriteLine(GwTreatVol(SharedIndex))
                    outputFile.WriteLine(GwEqArea(SharedIndex))
                    outputFile.WriteLine(GwEqDepth(SharedIndex))
                    outputFile.WriteLine(GwEqPerim(SharedIndex))
                    outputFile.WriteLine(GwEqL(SharedIndex))
                    outputFile.WriteLine(GwEqW(SharedIndex))
                Next
                ' Closing here flushes the file before the Using ends; disposing the already
                ' closed writer afterwards has no further effect.
                outputFile.Close()
            End Using
            ' These run only after the file is fully written and closed. An exception thrown by
            ' either one is also caught below, so INeedSaved would then stay set even though the
            ' file was written.
            UpdateMRF()
            SetWindowTitle()

        Catch ex As Exception
            Mouse.OverrideCursor = Nothing
            ' The message shows only the exception text, with no file path or section, and the
            ' method then returns without clearing INeedSaved.
            MsgBox(ex.Message)
            Exit Sub
        Finally
        End Try
        ' Reached only after a completed write (a failed one returns from the Catch above and stays
        ' unsaved). Without this the wait cursor would stay on every element of the application.
        Mouse.OverrideCursor = Nothing
        INeedSaved = False
    End Sub
End Class
