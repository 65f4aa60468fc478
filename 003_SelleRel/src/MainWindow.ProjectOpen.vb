' Reads a saved project text file line by line into the window's shared arrays and settings, then
' keeps a five-slot recent-files list in step with it. OpenProjectFile reads in a fixed positional
' order: version, title, units flag, one block per culvert, one per channel, IDF details,
' coefficient and rainfall rows, then optional top and scour sections. Any change to that layout
' must be made here in the same order. After a full read it calls UpdateMRF, which moves
' CSTFilePath to the front of the My.Settings slots and of RecentProjList. Clicking a recent entry
' sets CSTFilePath from its slot, then calls Startup and OpenProjectFile and refreshes the grids
' and plot.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Microsoft.Windows.Controls.Ribbon
Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Open Project File
    ''' </summary>
    Public Sub OpenProjectFile()
        ' Cid is declared outside the Try so the Finally block can close the same file number on
        ' every exit path.
        Dim Cid As Integer = 0
        Dim LineData As String = ""
        ' The saved units line is converted from text to Boolean on assignment, so a line that is
        ' not a Boolean value throws and is handled by the Catch below.
        Dim XSecMetric As Boolean = GoMetric
        Dim LoadFailed As Boolean = False
        ' The wait cursor is cleared again on each exit: the units mismatch, the Catch and the
        ' normal end.
        Mouse.OverrideCursor = Cursors.Wait
        Try
            ' FreeFile returns a file number not in use, which every LineInput and FileClose below
            ' must share.
            Cid = FreeFile()
            FileOpen(Cid, CSTFilePath, OpenMode.Input)
            '--Current Project Version
            LineData = LineInput(Cid)
            '--Project Comment
            ProjTitle = LineInput(Cid)
            '--Check Project Units Match
            '--Current Units State at Save
            XSecMetric = LineInput(Cid)
            '---check units
            If XSecMetric <> GoMetric Then
                ' On a units mismatch nothing past the units line has been read, but ProjTitle was
                ' already overwritten, so it is blanked along with the filename. This path leaves
                ' INeedSaved unchanged because it exits before the assignment at the end.
                Msg = "The system units of this file do not match the current Project Settings."
                Msg &= ControlChars.Cr & "Please reset the units before opening."
                MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK,
                    MessageBoxImage.Stop)
                FileClose(Cid)
                Mouse.OverrideCursor = Nothing
                ProjTitle = ""
                CSTFilename = ""
                SetWindowTitle()
                Exit Sub
            End If
            GoMetric = XSecMetric

            '--Culvert data
            For ItemIndex = 1 To Max
                '--Header
                LineData = LineInput(Cid)
                '--Culv ID
                CulvId(ItemIndex) = LineInput(Cid)
                '--Shape
                CuShape(ItemIndex) = LineInput(Cid)
                '--Inlet Edge
                InlEdge(ItemIndex) = LineInput(Cid)
                '--Material
                CulvMat(ItemIndex) = LineInput(Cid)
                '--Roughness
                CulvertManningN(ItemIndex) = LineInput(Cid)
                '--Pipe Rise
                PRise(ItemIndex) = LineInput(Cid)
                '--Span
                CulvLength(ItemIndex) = LineInput(Cid)
                '--Slope
                SLInv(ItemIndex) = LineInput(Cid)
                '--Pipe Span
                PSpan(ItemIndex) = LineInput(Cid)
                '--Depth
                InvD(ItemIndex) = LineInput(Cid)
                '--Up Invert
                InvU(ItemIndex) = LineInput(Cid)
                '--Number
                BarrelCount(ItemIndex) = LineInput(Cid)
                '--Skew
                SkewAng(ItemIndex) = LineInput(Cid)
                '--Top Elev
                TopElev(ItemIndex) = LineInput(Cid)
                '--Top Width
                TopWidth(ItemIndex) = LineInput(Cid)
                '--Crest Long
                CrestLength(ItemIndex) = LineInput(Cid)
                '--Flow Method
                CuQMethod(ItemIndex) = LineInput(Cid)
                '--Min
                QMin(ItemIndex) = LineInput(Cid)
                '--Max
                QMax(ItemIndex) = LineInput(Cid)
                '--Incr
                QIncr(ItemIndex) = LineInput(Cid)
                '--Hw Eval Elev
                StartHG(ItemIndex) = LineInput(Cid)
                '--Known Elev
                KnownElev(ItemIndex) = LineInput(Cid)
                '--User 'Q's
                For QIndex = 0 To MaxUserQs
                    '--ID Name
                    CuUserQsID(QIndex, ItemIndex) = LineInput(Cid)
                    '--Value
                    CuUserQs(QIndex, ItemIndex) = LineInput(Cid)
                Next QIndex
                '--Drainage Area
                DAreaCu(ItemIndex) = LineInput(Cid)
                '--RunOff Coefficient
                CulvertRunoffCoefficient(ItemIndex) = LineInput(Cid)
                '--Time of Concentration
                CulvertTimeOfConcentration(ItemIndex) = LineInput(Cid)
                '--Rational 'Q's for Idf Plot
                For QIndex = 1 To IdfCount
                    ' Each culvert block is a discarded header, 22 single fields, MaxUserQs+1
                    ' ID/value pairs, 3 runoff fields and IdfCount rational flows. With MaxUserQs
                    ' 9 and IdfCount 5 that gives 1+22+20+3+5 = 51 lines. The user Q arrays are
                    ' indexed (QIndex, ItemIndex) but this table is indexed (ItemIndex, QIndex).
                    CulvertRationalFlowTable(ItemIndex, QIndex) = LineInput(Cid)
                Next QIndex
            Next ItemIndex

            '--Channel Data
            For ItemIndex = 1 To Max
                '--Header
                LineData = LineInput(Cid)
                '--Channel ID
                ChannelId(ItemIndex) = LineInput(Cid)
                '--Channel Type
                ChType(ItemIndex) = LineInput(Cid)
                '--Bottom Width
                ChBWidth(ItemIndex) = LineInput(Cid)
                '--Channel side slope left
                SideSlopeL(ItemIndex) = LineInput(Cid)
                '--Channel side slope right
                SideSlopeR(ItemIndex) = LineInput(Cid)
                '--Channel Depth
                ChDepthDia(ItemIndex) = LineInput(Cid)
                '--Channel Slope
                ChSlinv(ItemIndex) = LineInput(Cid)
                '--Channel Upstream
                ChInvEl(ItemIndex) = LineInput(Cid)
                '--Roughness
                ChannelManningN(ItemIndex) = LineInput(Cid)
                '--Q Method
                ChMethod(ItemIndex) = LineInput(Cid)
                '--Min Depth
                ChQMin(ItemIndex) = LineInput(Cid)
                '--Max Depth
                ChQMax(ItemIndex) = LineInput(Cid)
                '--Depth Increment
                ChQIncr(ItemIndex) = LineInput(Cid)
                '--Known Depth
                ChKnownD(ItemIndex) = LineInput(Cid)
                '--User Depths
                For QIndex = 0 To MaxUserQs
                    '--ID
                    ChUserQsID(QIndex, ItemIndex) = LineInput(Cid)
                    '--User Depth
                    ChUserQs(QIndex, ItemIndex) = LineInput(Cid)
                Next QIndex
                ' Each channel point takes three lines: station into slot 0, elevation into slot
                ' 1, and its own roughness. Because the loop starts at 0, MaxUserPts+1 points are
                ' read.
                For QIndex = 0 To MaxUserPts
                    '--User Variable Station/Elevation
                    StationElevation(QIndex, 0, ItemIndex) = LineInput(Cid)
                    '--Elevation
                    StationElevation(QIndex, 1, ItemIndex) = LineInput(Cid)
                    '--n value
                    ChannelUserManningN(QIndex, ItemIndex) = LineInput(Cid)
                Next QIndex
                '--Drainage Area
                DAreaCh(ItemIndex) = LineInput(Cid)
                '--RunOff Coefficient
                ChannelRunoffCoefficient(ItemIndex) = LineInput(Cid)
                '--Time of Concentration
                ChannelTimeOfConcentration(ItemIndex) = LineInput(Cid)

                '--Rational 'Q's for Idf Plot
                For QIndex = 1 To IdfCount
                    ' A channel block is a discarded header, 14 single fields, 2*(MaxUserQs+1)
                    ' user depth lines, 3*(MaxUserPts+1) point lines, 3 runoff fields and IdfCount
                    ' rational flows. The table is indexed (ItemIndex, QIndex) like the culvert
                    ' one.
                    ChannelRationalFlowTable(ItemIndex, QIndex) = LineInput(Cid)
                Next QIndex
            Next ItemIndex

            '--IDF Filename
            LineData = LineInput(Cid)
            '--IDF Path and File Name
            IdfFilename = LineInput(Cid)
            ' The IDF file name and its path are stored on separate lines after a discarded label
            ' line.
            IDFFilePath = LineInput(Cid)
            '--IDF Developement method
            IDFDevMethod = LineInput(Cid)
            '--IDF data source type
            IdfType = LineInput(Cid)
            '--IDF Chart Title
            IDFChartTitle = LineInput(Cid)

            '--coefficients Title
            LineData = LineInput(Cid)
            ' Two lines are read and discarded before the coefficient rows begin.
            LineData = LineInput(Cid)
            Dim Coeff() As String

            ' Each of the IdfCount rows must hold at least five comma-separated fields. A shorter
            ' row throws an index error that ends the load in the Catch.
            For ItemIndex = 1 To IdfCount
                LineData = LineInput(Cid)
                Coeff = LineData.Split(CChar(","))
                ' Val parses the leading number with '.' as the decimal mark whatever the culture,
                ' and gives 0 for text that does not start with a number. For example, the row
                ' "1.5,2,0.3,0,1" sets IdfScaleFactor 1.5, CoeffB 2, CoeffD 0.3, CoeffE 0 and
                ' CoeffF 1.
                IdfScaleFactor(ItemIndex) = CSng(Val(Coeff(0)))
                CoeffB(ItemIndex) = CSng(Val(Coeff(1)))
                CoeffD(ItemIndex) = CSng(Val(Coeff(2)))
                CoeffE(ItemIndex) = CSng(Val(Coeff(3)))
                CoeffF(ItemIndex) = CSng(Val(Coeff(4)))
            Next ItemIndex
            '--5min 60 Min
            LineData = LineInput(Cid)
            '5 Min
            Dim RainInt() As String
            ' One label line is skipped, then each of IdfCount rows needs at least four fields,
            ' for the 5, 15, 30 and 60 minute intensities in that order.
            For ItemIndex = 1 To IdfCount
                LineData = LineInput(Cid)
                RainInt = LineData.Split(CChar(","))
                Min5(ItemIndex) = CSng(Val(RainInt(0)))
                Min15(ItemIndex) = CSng(Val(RainInt(1)))
                Min30(ItemIndex) = CSng(Val(RainInt(2)))
                Min60(ItemIndex) = CSng(Val(RainInt(3)))
            Next ItemIndex

            '--Top Data
            If Not EOF(Cid) Then
                ' The EOF check lets files that end after the rainfall rows still load. Once the
                ' section starts, all Max blocks of 2 + 2*MaxSecPts lines must be present, or
                ' reading past the end throws.
                For ItemIndex = 1 To Max
                    '--Top type
                    TopType(ItemIndex) = LineInput(Cid)
                    '--Centerline Station
                    CenterlineStation(ItemIndex) = LineInput(Cid)
                    '--Top Data
                    For QIndex = 1 To MaxSecPts
                        '--X'
                        TopStaEl(QIndex, 0, ItemIndex) = LineInput(Cid)
                        '--Y'
                        TopStaEl(QIndex, 1, ItemIndex) = LineInput(Cid)
                    Next QIndex
                Next ItemIndex
            End If

            '--Scour Data
            If Not EOF(Cid) Then
                ' Unlike the top section, the scour section begins with a label line that is
                ' discarded. It then reads five lines per item for Max items.
                LineData = LineInput(Cid)
                For ItemIndex = 1 To Max
                    '--Bottom Drop
                    ScourDropHt(ItemIndex) = LineInput(Cid)
                    '--Scour Soil
                    ScourSoilType(ItemIndex) = LineInput(Cid)
                    '--Std Deviation
                    ScourStdDev(ItemIndex) = LineInput(Cid)
                    '--Froude
                    ScourShear(ItemIndex) = LineInput(Cid)
                    '--Safety
                    ScourPI(ItemIndex) = LineInput(Cid)
                Next ItemIndex
            End If

            ' The file is closed before UpdateMRF, so the recent list changes only after a read
            ' that reached this point without error.
            FileClose(Cid)
            '--Update MRF List
            UpdateMRF()
        Catch ex As Exception
            ' Arrays keep whatever was read before the failure; only the filename is cleared. The
            ' message shows the exception text.
            Mouse.OverrideCursor = Nothing
            MsgBox(ex.Message)
            LoadFailed = True
            CSTFilename = ""
        Finally
            ' Finally also runs on the Exit Sub of the units-mismatch path.
            FileClose(Cid)
        End Try
        ' The project read whole matches the file on disk; a partly loaded one still needs a save.
        INeedSaved = LoadFailed
        Mouse.OverrideCursor = Nothing
        ' The title is refreshed last so it reflects a filename cleared by a failed load.
        SetWindowTitle()

    End Sub
    ''' <summary>
    ''' if a MRF file is opened or saved there is updated for the order of recent opned files
    ''' if MRF path already exsit - need change the name in Recent list and my.setting file.
    ''' </summary>
    Public Sub UpdateMRF()
        ' Select Case compares the path with slots 0 to 4 in turn, and the first match decides how
        ' many slots shift. RecentProjList must already hold at least five items, since indexes up
        ' to 4 are assigned.
        Dim mrfPath As String = CSTFilePath
        Select Case mrfPath
            ' A path already in slot 0 needs no reordering, so this case does nothing.
            Case My.Settings.MrfFilePath0
            Case My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = CSTFilePath
                RecentProjList.Items(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = Path.GetFileName(CSTFilePath)
            ' For a match in slot 2, old slot 1 moves to slot 2, old slot 0 to slot 1 and the path
            ' to slot 0. Slots 3 and 4 are untouched, so no entry is lost or duplicated.
            Case My.Settings.MrfFilePath2
                ' Slots are copied from the highest affected one downward so each value is read
                ' before it is overwritten.
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = CSTFilePath
                RecentProjList.Items(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = Path.GetFileName(CSTFilePath)
            Case My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = CSTFilePath
                RecentProjList.Items(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = Path.GetFileName(CSTFilePath)
            Case My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = CSTFilePath
                RecentProjList.Items(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = Path.GetFileName(CSTFilePath)
            ' A new path shifts every slot down one and drops the old slot 4 entry.
            Case Else
                My.Settings.MrfFilePath4 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = CSTFilePath
                RecentProjList.Items(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = Path.GetFileName(CSTFilePath)
        End Select
    End Sub
    ''' <summary>
    ''' MouseLeft click on the recent opened file to open the file
    ''' </summary>
    Private Sub RecentProjList_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles RecentProjList.MouseLeftButtonUp
        ' Only a single click opens a file; any other click count just closes the menu and clears
        ' the selection.
        If e.ClickCount = 1 Then
            ' The application menu is closed before the save dialog is shown.
            CType(Ribbon.ApplicationMenu, RibbonMenuButton).IsDropDownOpen = False
            ' The current project is offered for saving before CSTFilePath is replaced. The
            ' previous values are captured after the dialog, so a restore uses them as the dialog
            ' left them.
            SaveProjectDialog()
            Dim PrevFilePath As String = CSTFilePath
            Dim PrevFilename As String = CSTFilename
            Select Case RecentProjList.SelectedIndex
                Case 0
                    CSTFilePath = My.Settings.MrfFilePath0
                    CSTFilename = Path.GetFileName(My.Settings.MrfFilePath0.ToString)
                Case 1
                    CSTFilePath = My.Settings.MrfFilePath1
                    CSTFilename = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                Case 2
                    CSTFilePath = My.Settings.MrfFilePath2
                    CSTFilename = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                Case 3
                    CSTFilePath = My.Settings.MrfFilePath3
                    CSTFilename = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                Case 4
                    CSTFilePath = My.Settings.MrfFilePath4
                    CSTFilename = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                ' An index outside 0 to 4, such as -1 when nothing is selected, loads nothing.
                Case Else
                    RecentProjList.SelectedIndex = -1
                    Exit Sub
            End Select
            ' A blank slot loads nothing and keeps the current project.
            If String.IsNullOrEmpty(CSTFilePath) Then
                CSTFilePath = PrevFilePath
                CSTFilename = PrevFilename
                RecentProjList.SelectedIndex = -1
                Exit Sub
            End If
            Mouse.OverrideCursor = Cursors.Wait
            ' The selection is cleared before loading so the list shows no item as selected
            ' afterwards.
            RecentProjList.SelectedIndex = -1
            ' Startup runs before OpenProjectFile, which reads from the CSTFilePath set above.
            Startup()
            OpenProjectFile()
            Mouse.OverrideCursor = Nothing
            ' These steps run even if the load failed. They select the first culvert and channel,
            ' switch to the culvert views, and rebuild both input grids and the culvert plot from
            ' the arrays as they stand.
            CulvNo = 1
            ChannelNumber = 1
            Culv.IsSelected = True
            CulvTab.IsSelected = True
            RadButCulvProfile.IsChecked = True
            UpdateCulvInputGrid()
            UpdateChInputGrid()
            PlotDirectorCulv()
        Else
            ' Any click count other than one closes the menu without opening a file.
            CType(Ribbon.ApplicationMenu, RibbonMenuButton).IsDropDownOpen = False
            RecentProjList.SelectedIndex = -1
        End If
    End Sub

End Class
