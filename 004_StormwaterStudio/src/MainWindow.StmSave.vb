' Writes the current storm sewer project to a text .stm file at StmFilePath and keeps a five-entry
' recent-project list current in user settings and in RecentProjList. SaveSTMFile writes, in a
' fixed order, a version header, the project-wide design settings, one block per line from 1 to
' LastLineNo, the IDF rainfall data, and a trailer of fixed placeholder records. VB's WriteLine
' writes each record as comma-separated values with strings in quotes, so the sequence of calls is
' the file layout and any reader must consume it in the same order. UpdateMRF works only on
' SwsFilePath and the MrfFilePath0 to MrfFilePath4 settings, with slot 0 as the most recent.
Option Strict Off
Option Explicit On

Imports C1.WPF
Imports C1.WPF.C1Chart
Imports System.Windows
Imports System.Windows.Input
Imports System.Deployment.Application

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Public Sub SaveSTMFile()
        Dim FN As Integer
        Dim Temp As String
        Dim itype As Integer

        ' When the Hydraflow flag is set the user must confirm. No leaves before any file is
        ' opened. Yes clears the flag, so later saves in the session do not ask again.
        If Hydraflow Then
            Msg = "Cannot save in Hydraflow v2008 format." & vbCr & "Continue?"
            Dim mResult As Object = MessageBox.Show(Msg, "Save .stm file", MessageBoxButton.YesNo, MessageBoxImage.Question)
            Select Case mResult
                Case vbNo
                    Exit Sub
                Case vbYes
                    Hydraflow = False 'new .stm file is created
            End Select
        End If

        ' The Select near the end of the line loop has no Case Else, so an Inltype outside 0 to 8
        ' keeps the previous line's itype, or this 0 for the first line.
        itype = 0

        ' The wait cursor is cleared in the Catch, in the Finally and after the Try, so no path
        ' leaves it set.
        Mouse.OverrideCursor = Cursors.Wait

        Try
            FN = FreeFile()
            ' Output mode creates the file or truncates an existing one, so every save rewrites
            ' the whole file.
            FileOpen(FN, StmFilePath, OpenMode.Output)

            ' A version of zero is set to 2015 before the header is built, and the stored field
            ' keeps that value afterwards. Format with "0" writes it as whole digits.
            If C3DSTMFileVersion = 0 Then C3DSTMFileVersion = 2015

            WriteLine(FN, "Storm Sewers for AutoCAD Civil 3D " & Format(C3DSTMFileVersion, "0"))
            WriteLine(FN, "Project Name = ", ProjTitle)
            WriteLine(FN, "SI Units? ", GoMetric)
            WriteLine(FN, "Total No. Lines = ", LastLineNo)
            WriteLine(FN, "Starting HGL = ", HgDn(1))
            WriteLine(FN, "Return Period Index = ", RtnP)
            WriteLine(FN, "Min Cover = ", MCV)
            WriteLine(FN, "Zero Min Cover at outfalls = ", MCVZeroOut)
            WriteLine(FN, "Design Vel = ", VD)
            WriteLine(FN, "Min Slope = ", MinSlope)
            WriteLine(FN, "Max Slope = ", MaxSlope)
            WriteLine(FN, "Min Pipe Size = ", MnPS)
            WriteLine(FN, "Max Pipe Size = ", MxPS)
            WriteLine(FN, "Default Pipe n-value = ", DPipeNv)
            WriteLine(FN, "Omit 21-inch pipes = ", Omit21)
            WriteLine(FN, "Omit 27-inch pipes = ", Omit27)
            WriteLine(FN, "Omit 33-inch pipes = ", Omit33)

            WriteLine(FN, "Design Alignment = ", Align)
            WriteLine(FN, "Allow smaller downstream pipe sizes = ", PipeDecrease)
            WriteLine(FN, "N-Value of Inlets = ", NVI)
            WriteLine(FN, "Grate Design Depth = ", DesignD)
            ' The three composite coefficients come from row 1 of CompRC only.
            WriteLine(FN, "Composite C1 = ", CompRC(1, 1))
            WriteLine(FN, "Composite C2 = ", CompRC(1, 2))
            WriteLine(FN, "Composite C3 = ", CompRC(1, 3))
            ' This and several settings below are written as constants whatever the project state,
            ' so the file always claims these options.
            WriteLine(FN, "Min. Starting Depth = ", "Normal")
            WriteLine(FN, "Accumulate Known Qs = ", AddKnownQs)
            WriteLine(FN, "Use Inlet Captured Flows in System = ", UseInletCaptured)
            WriteLine(FN, "Auto Compute Junct. Loss Coeff. = ", True)
            WriteLine(FN, "Allow Supercritical Depth = ", True) 'always.
            WriteLine(FN, "Supress Pipe Travel Time = ", SupressTc)
            WriteLine(FN, "Minimum Tc used to calc Intensity", MinTc)
            WriteLine(FN, "Check for Inlet Control? = ", True) 'always.
            WriteLine(FN, "Correct for EGL discrepancy = ", True)
            WriteLine(FN, "Using HDS-5 Method? = ", True) 'always.
            WriteLine(FN, "Curb Opening = ", DCurbOpening)

            WriteLine(FN, "LINE DATA =============================")
            ' The first network takes the project title. Networks that start later are named
            ' inside the loop.
            WriteLine(FN, "Network Name = ", ProjTitle)
            For CursorX = 1 To LastLineNo
                If DnsLn(CursorX) = 0 And CursorX > 1 Then
                    WriteLine(FN, "Network Name = ", "Line " & CursorX.ToString & " Network")
                End If
                WriteLine(FN, "Line No. = ", CursorX)
                WriteLine(FN, "Line ID = ", LId(CursorX))
                WriteLine(FN, "Downstream Line No. = ", DnsLn(CursorX))
                ' The downstream point pairs ReachStartXs with YcrdD, and the upstream point pairs
                ' ReachEndXs with Ycrd.
                WriteLine(FN, "X,Y Coord Dn = ", ReachStartXs(CursorX), YcrdD(CursorX))
                WriteLine(FN, "X,Y Coord Up = ", ReachEndXs(CursorX), Ycrd(CursorX))
                WriteLine(FN, "Deflection Angle = ", Ang(CursorX))
                WriteLine(FN, "Bearing = ", Bearing(CursorX))
                WriteLine(FN, "Known Q = ", DQ(CursorX))
                WriteLine(FN, "Sub Drainage Area 1 = ", CompA(CursorX, 1))
                WriteLine(FN, "Sub Drainage Area 2 = ", CompA(CursorX, 2))
                WriteLine(FN, "Sub Drainage Area 3 = ", CompA(CursorX, 3))
                WriteLine(FN, "Drainage Area = ", Area(CursorX))
                WriteLine(FN, "Runoff Coeff. = ", RC(CursorX))
                WriteLine(FN, "Inlet Time = ", InTm(CursorX))
                WriteLine(FN, "Line Length = ", ReachLengths(CursorX))
                WriteLine(FN, "Invert Elev Dn = ", InvD(CursorX))
                WriteLine(FN, "Line Slope = ", SLInv(CursorX))
                WriteLine(FN, "Invert Elev Up = ", InvU(CursorX))
                WriteLine(FN, "Rise = ", PRise(CursorX))
                WriteLine(FN, "Span = ", PSpan(CursorX))
                WriteLine(FN, "No. Barrels = ", BaseNodeCount(CursorX))
                WriteLine(FN, "N-Value = ", ManningN(CursorX))
                ' LType 0, 1 and 2 become the text codes Cir, Ell and Box. Any other value is
                ' written as Cir.
                Select Case LType(CursorX)
                    Case 0
                        Temp = "Cir" : Exit Select
                    Case 1
                        Temp = "Ell" : Exit Select
                    Case 2
                        Temp = "Box" : Exit Select
                    Case Else
                        Temp = "Cir"
                End Select
                WriteLine(FN, "Line Type = ", Temp)
                WriteLine(FN, "Line Part ID = ", "")
                WriteLine(FN, "Line Part Description = ", "")
                WriteLine(FN, "Junction Loss Coeff = ", 1) 'always.
                WriteLine(FN, "Ground / Rim Elev Dn = ", GroundElevationDown(CursorX))
                WriteLine(FN, "Ground / Rim Elev Up = ", EndElevations(CursorX))
                ' Converts the internal inlet type numbering to the file's junction numbering.
                ' Types 0 to 3 pass through unchanged, while 4 to 8 become 7, 8, 4, 5 and 6. For
                ' example, Inltype 6 writes junction type 4.
                Select Case Inltype(CursorX)
                    Case 0, 1, 2, 3 : itype = Inltype(CursorX) : Exit Select
                    Case 4 : itype = 7 : Exit Select
                    Case 5 : itype = 8 : Exit Select
                    Case 6 : itype = 4 : Exit Select
                    Case 7 : itype = 5 : Exit Select
                    Case 8 : itype = 6 : Exit Select
                End Select
                WriteLine(FN, "Junction Type = ", itype)
                WriteLine(FN, "Junction Part ID = ", "")
                WriteLine(FN, "Junction Part Description = ", "")
                WriteLine(FN, "User def. Sta = ", 0, 0) 'always.
                ' The Tc method and the 36 values that follow have no labels. They are twelve
                ' values for each of the three column indexes: four sheet, three shallow and five
                ' channel values. A reader can find them only by position.
                WriteLine(FN, TcMethod(CursorX))
                For ColumnIndex = 1 To 3
                    WriteLine(FN, SheetNv(CursorX, ColumnIndex))
                    WriteLine(FN, SheetFl(CursorX, ColumnIndex))
                    WriteLine(FN, SheetPrecip(CursorX, ColumnIndex))
                    WriteLine(FN, SheetSlope(CursorX, ColumnIndex))
                    WriteLine(FN, ShallowFl(CursorX, ColumnIndex))
                    WriteLine(FN, ShallowSlope(CursorX, ColumnIndex))
                    WriteLine(FN, ShallowSurface(CursorX, ColumnIndex))
                    WriteLine(FN, ChannelArea(CursorX, ColumnIndex))
                    WriteLine(FN, ChannelWp(CursorX, ColumnIndex))
                    WriteLine(FN, ChannelSlope(CursorX, ColumnIndex))
                    WriteLine(FN, ChannelNv(CursorX, ColumnIndex))
                    WriteLine(FN, ChannelFl(CursorX, ColumnIndex))
                Next
                ' Hydraulic results are saved with the inputs, so the file carries the last
                ' computed HGL, EGL and velocities for each line.
                WriteLine(FN, "HGL Down = ", HgDn(CursorX))
                WriteLine(FN, "HGL Up = ", HgUp(CursorX))
                WriteLine(FN, "HGL Junct = ", HgJ(CursorX))
                WriteLine(FN, "EGL Down = ", EgD(CursorX))
                WriteLine(FN, "EGL Up = ", EgU(CursorX))
                WriteLine(FN, "EGL Junct = ", EgJ(CursorX))
                WriteLine(FN, "Velocity Down = ", VDn(CursorX))
                WriteLine(FN, "Velocity Up = ", VUp(CursorX))
                WriteLine(FN, "Downstream Inlet No. = ", DnInl(CursorX))
                WriteLine(FN, "Inlet Length = ", InL(CursorX))
                WriteLine(FN, "Inlet throat height = ", InTh(CursorX))
                WriteLine(FN, "Grate Opening Area = ", GArea(CursorX))
                WriteLine(FN, "Grate Width = ", GtW(CursorX))
                WriteLine(FN, "Grate Length = ", GtL(CursorX))
                WriteLine(FN, "Known Capacity = ", InlCap(CursorX))
                WriteLine(FN, "Gutter Width = ", InGw(CursorX))
                WriteLine(FN, "Gutter Slope = ", InGs(CursorX))
                WriteLine(FN, "Inlet Cross Slope Sw = ", InSw(CursorX))
                WriteLine(FN, "Inlet Cross Slope Sx = ", InSx(CursorX))
                WriteLine(FN, "Inlet Sag = ", InlSag(CursorX))
                WriteLine(FN, "Inlet ID = ", InLid(CursorX))
                WriteLine(FN, "Local Inlet Depression = ", DepInl(CursorX))
                WriteLine(FN, "Gutter N-Value = ", GutterNv(CursorX))
                ' The structure shape is always Cir, and every line gets the same project-wide
                ' DStrLen and DStrWid rather than its own values.
                WriteLine(FN, "Structure Shape = ", "Cir") 'always.
                WriteLine(FN, "Structure Length = ", DStrLen)
                WriteLine(FN, "Structure Width = ", DStrWid)
                WriteLine(FN, "---------------------------------------")
            Next
            ' A lone 0 after the last line's separator closes the line section before the IDF data
            ' begins.
            WriteLine(FN, 0)
            WriteLine(FN, "IDF Curves")
            WriteLine(FN, IdfType)
            ' The IDF section holds the type, then four rows of eight coefficients, then eight
            ' rows of four values each from Min5, Min15, Min30 and Min60.
            WriteLine(FN, CoeffB(1), CoeffB(2), CoeffB(3), CoeffB(4), CoeffB(5), CoeffB(6), CoeffB(7), CoeffB(8))
            WriteLine(FN, CoeffD(1), CoeffD(2), CoeffD(3), CoeffD(4), CoeffD(5), CoeffD(6), CoeffD(7), CoeffD(8))
            WriteLine(FN, CoeffE(1), CoeffE(2), CoeffE(3), CoeffE(4), CoeffE(5), CoeffE(6), CoeffE(7), CoeffE(8))
            WriteLine(FN, CoeffF(1), CoeffF(2), CoeffF(3), CoeffF(4), CoeffF(5), CoeffF(6), CoeffF(7), CoeffF(8))
            For CursorX = 1 To 8
                WriteLine(FN, Min5(CursorX), Min15(CursorX), Min30(CursorX), Min60(CursorX))
            Next
            WriteLine(FN, IdfFilename)
            ' These trailer records are fixed placeholders. Custom IDF parameters and parcel
            ' options are written as off or empty, and both parcel counts are 0.
            WriteLine(FN, False, "", "") 'Custom IDF Parameters
            WriteLine(FN, 0, 0, 0, 0) 'Master Network Summary Labels
            WriteLine(FN, False, "", "") 'Parcel Parameters
            WriteLine(FN, "Number of Parcel lines = ", 0)
            WriteLine(FN, "Number of Parcel circles = ", 0)
            WriteLine(FN, 0, 0, 0, 0)
            FileClose(FN)
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so the caller cannot tell the save
            ' failed. The file on disk may hold only the records written before the error.
            Mouse.OverrideCursor = Nothing
            MsgBox(ex.Message)
        Finally ' This code is always executed.
            ' The Finally closes the file number even when a WriteLine throws, so the handle is
            ' not left open.
            FileClose(FN)
            Mouse.OverrideCursor = Nothing
        End Try
        Mouse.OverrideCursor = Nothing
    End Sub
    ''' <summary>
    ''' Keeps a most-recent-first list of five project paths in MrfFilePath0 to MrfFilePath4 and
    ''' mirrors their file names into items 0 to 4 of RecentProjList, which must already hold at
    ''' least five items. Select Case tests SwsFilePath against the slots in order and takes the
    ''' first match. A match in slot k shifts slots 0 to k-1 down by one and puts the path in slot
    ''' 0, leaving the slots after k untouched. For example, a path found in slot 2 moves old slot 1
    ''' to 2, old slot 0 to 1, and itself to 0.
    ''' </summary>
    Public Sub UpdateMRF()
        'Update the recent file list.
        Select Case SwsFilePath
            ' Already at the top, so nothing changes.
            Case My.Settings.MrfFilePath0
            Case My.Settings.MrfFilePath1 'move it to the top of the list.
                ' Each branch assigns from the bottom slot upward, so every value is copied down
                ' before its own slot is overwritten.
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = SwsFilePath
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(SwsFilePath)

            Case My.Settings.MrfFilePath2 'move it to the top of the list.
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = SwsFilePath
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(SwsFilePath)

            Case My.Settings.MrfFilePath3 'move it to the top of the list.
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = SwsFilePath
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(SwsFilePath)

            Case My.Settings.MrfFilePath4 'move it to the top of the list.
                My.Settings.MrfFilePath4 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = SwsFilePath
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(SwsFilePath)
            ' A path not in the list pushes every entry down one place. The previous slot 4 is
            ' dropped, so the list never grows past five.
            Case Else ' add it to the top of the list
                My.Settings.MrfFilePath4 = My.Settings.MrfFilePath3 'move up the rest of them
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = SwsFilePath
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(SwsFilePath)
        End Select
    End Sub ' update MRF
End Class ' MainWindow
