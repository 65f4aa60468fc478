' Saves the whole project to the plain-text file at SwsFilePath by writing one value per line,
' with divider lines that start each section. The layout is positional: counts are written before
' the blocks they size, and per-line blocks run from 1 to LastLineNo, so adding, removing or
' reordering a write moves every value after it. When only the image-map background is shown, the
' canvas background is also exported as a bitmap beside the project file. A successful save
' refreshes the recent-file list, clears the unsaved flag and retitles the window. Any exception
' shows its message and leaves the project marked unsaved.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Windows.Threading
Imports System.Windows.Ink
Imports System.Windows.Controls.Primitives
Imports Microsoft.Windows.Controls.Ribbon
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Net.Mail

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Overwrites the file at SwsFilePath, because the append argument is False, so SwsFilePath and
    ''' SwsFilename must already name the target before this is called.
    ''' </summary>
    Public Sub SaveProjectFile()
        'update project file

        If BackMapOn = True And DXFBackOn = False And XMLBackOn = False Then
            ' This is the same three-flag test that guards the bitmap export further down, so
            ' these two calls redraw the plan before the canvas background is captured.
            Call DrawingExtents()
            Call RefreshPlan()
        End If
        ' Scratch strings for the space-separated surface rows and the comma-separated IDF rows,
        ' reused across sections.
        Dim spts As String = ""
        Dim outStr As String = ""
        ' Any exception raised inside this block jumps to the Catch, which shows the message and
        ' returns before INeedSaved.ProjectFile is cleared.
        Try    'for save error trapping
            'Write to file
            Using objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(SwsFilePath, False)
                'write a new line to the file for each project property

                objWriter.WriteLine("Stormwater Studio Project File " & AppVersion)  'spaces used to parse items into arrays when reading files
                ' The version header is followed by the title, the units flag and the line count,
                ' in that fixed order.
                objWriter.WriteLine(ProjTitle)
                objWriter.WriteLine(GoMetric)
                ' The line count comes before the per-line blocks and also bounds every later
                ' per-line section. With zero lines, no block is written.
                objWriter.WriteLine(LastLineNo)
                ' Arrays are read from index 1, so slot 0 of each per-line array is never saved.
                For CursorX = 1 To LastLineNo
                    ' The divider plus the record number give 25 lines for this first group of
                    ' each record, ending with QOutLineNo.
                    objWriter.WriteLine("New Line --------------------")
                    objWriter.WriteLine(CursorX)
                    objWriter.WriteLine(LId(CursorX))
                    objWriter.WriteLine(DnsLn(CursorX))
                    objWriter.WriteLine(ReachStartXs(CursorX))
                    objWriter.WriteLine(YcrdD(CursorX))
                    objWriter.WriteLine(ReachEndXs(CursorX))
                    objWriter.WriteLine(Ycrd(CursorX))
                    objWriter.WriteLine(Ang(CursorX))
                    objWriter.WriteLine(Bearing(CursorX))
                    objWriter.WriteLine(ReachLengths(CursorX))
                    objWriter.WriteLine(LType(CursorX))
                    objWriter.WriteLine(PRise(CursorX))
                    objWriter.WriteLine(PSpan(CursorX))
                    objWriter.WriteLine(InvD(CursorX))
                    objWriter.WriteLine(SLInv(CursorX))
                    objWriter.WriteLine(InvU(CursorX))
                    objWriter.WriteLine(BaseNodeCount(CursorX))
                    objWriter.WriteLine(ManningN(CursorX))
                    objWriter.WriteLine(GroundElevationDown(CursorX))
                    objWriter.WriteLine(EndElevations(CursorX))
                    objWriter.WriteLine(Benching(CursorX))
                    objWriter.WriteLine(StartHG(CursorX))
                    objWriter.WriteLine(QOutLineNo(CursorX))

                    ' Each record continues with four runoff values and then a fixed number of
                    ' composite rows.
                    objWriter.WriteLine("Runoff --------------------")
                    objWriter.WriteLine(DQ(CursorX))
                    objWriter.WriteLine(Area(CursorX))
                    objWriter.WriteLine(RC(CursorX))
                    objWriter.WriteLine(InTm(CursorX))
                    ' Every record writes all MaxComposite composite rows, used or not. If
                    ' MaxComposite were 5, this loop would add 15 lines to each record.
                    Dim LOP As Integer = MaxComposite
                    For ConnectingScanIndex = 1 To LOP
                        objWriter.WriteLine(CompDesc(CursorX, ConnectingScanIndex))
                        objWriter.WriteLine(CompA(CursorX, ConnectingScanIndex))
                        objWriter.WriteLine(CompRC(CursorX, ConnectingScanIndex))
                    Next

                    ' The time-of-concentration group is the method plus three columns of 12
                    ' values, so it always adds 36 lines after TcMethod.
                    objWriter.WriteLine("Tc --------------------")
                    objWriter.WriteLine(TcMethod(CursorX))
                    ' The loop runs over the columns, so each column's sheet, shallow and channel
                    ' values are written together rather than grouped by kind.
                    For ColumnIndex = 1 To 3
                        objWriter.WriteLine(SheetNv(CursorX, ColumnIndex))
                        objWriter.WriteLine(SheetFl(CursorX, ColumnIndex))
                        objWriter.WriteLine(SheetPrecip(CursorX, ColumnIndex))
                        objWriter.WriteLine(SheetSlope(CursorX, ColumnIndex))
                        objWriter.WriteLine(ShallowFl(CursorX, ColumnIndex))
                        objWriter.WriteLine(ShallowSlope(CursorX, ColumnIndex))
                        objWriter.WriteLine(ShallowSurface(CursorX, ColumnIndex))
                        objWriter.WriteLine(ChannelArea(CursorX, ColumnIndex))
                        objWriter.WriteLine(ChannelWp(CursorX, ColumnIndex))
                        objWriter.WriteLine(ChannelSlope(CursorX, ColumnIndex))
                        objWriter.WriteLine(ChannelNv(CursorX, ColumnIndex))
                        objWriter.WriteLine(ChannelFl(CursorX, ColumnIndex))
                    Next

                    ' The inlet group closes each line record with 16 values after its divider.
                    objWriter.WriteLine("Inlet --------------------")
                    objWriter.WriteLine(Inltype(CursorX))
                    objWriter.WriteLine(DnInl(CursorX))
                    objWriter.WriteLine(InL(CursorX))
                    objWriter.WriteLine(InTh(CursorX))
                    objWriter.WriteLine(GArea(CursorX))
                    objWriter.WriteLine(GtW(CursorX))
                    objWriter.WriteLine(GtL(CursorX))
                    objWriter.WriteLine(InlCap(CursorX))
                    objWriter.WriteLine(InGw(CursorX))
                    objWriter.WriteLine(InGs(CursorX))
                    objWriter.WriteLine(InSw(CursorX))
                    objWriter.WriteLine(InSx(CursorX))
                    objWriter.WriteLine(InlSag(CursorX))
                    objWriter.WriteLine(InLid(CursorX))
                    objWriter.WriteLine(DepInl(CursorX))
                    objWriter.WriteLine(GutterNv(CursorX))  '5.0.1
                Next

                objWriter.WriteLine("User-defined Labels --------------------")
                ' The label count is written first so the label rows that follow can be counted
                ' off. Each label takes six lines.
                objWriter.WriteLine(LbIndex)
                For ConnectingScanIndex = 1 To LbIndex
                    objWriter.WriteLine(MyLabel(ConnectingScanIndex).X)
                    objWriter.WriteLine(MyLabel(ConnectingScanIndex).Y)
                    objWriter.WriteLine(MyLabel(ConnectingScanIndex).Text)
                    ' The font name and colour are saved as their ToString text, not as numbers.
                    objWriter.WriteLine(MyLabel(ConnectingScanIndex).FName.ToString())
                    objWriter.WriteLine(MyLabel(ConnectingScanIndex).FSize)
                    objWriter.WriteLine(MyLabel(ConnectingScanIndex).FColor.ToString())
                Next

                objWriter.WriteLine("Rainfall IDF --------------------")
                ' The IDF name, path, method, type and chart title are written before any curve
                ' rows.
                objWriter.WriteLine(IdfFilename)
                objWriter.WriteLine(IDFFilePath)
                objWriter.WriteLine(IDFDevMethod)
                objWriter.WriteLine(IdfType)
                objWriter.WriteLine(IDFChartTitle)
                'save as x axis chart for selected techniques, just make them all x axis type always to save writing code for all techniques
                Select Case IdfType
                    Case "FHA"
                        objWriter.WriteLine("I = B/(Tc + D)^E)")
                        objWriter.WriteLine("Equation Coefficients = B, D, E, n/a")
                    Case "Poly"
                        objWriter.WriteLine("I = A + BX + CX^2 + DX^3")
                        objWriter.WriteLine("Equation Coefficients = A, B, C, D")
                    Case Else
                End Select
                ' One row per curve holds five comma-joined values. For example, coefficients 1,
                ' 2, 3, 4 and 5 give the line "1,2,3,4,5".
                For CursorX = 1 To CurveCount   '4.6 A - F
                    outStr = Coefficients(CursorX).ToString + "," + CoeffB(CursorX).ToString + "," + CoeffD(CursorX).ToString + "," + CoeffE(CursorX).ToString + "," + CoeffF(CursorX).ToString
                    objWriter.WriteLine(outStr)
                Next
                ' This label line is always written, even when CurveCount is zero and no rows
                ' follow it.
                objWriter.WriteLine("Intermediate Intensity Values = 5-min, 15-min, 30-min, 60-min")
                For CursorX = 1 To CurveCount  '4.6 intermediate intensities
                    ' Four intermediate intensities per curve are joined the same way as the
                    ' coefficients, in the order the label above lists.
                    outStr = Min5(CursorX).ToString + "," + Min15(CursorX).ToString + "," + Min30(CursorX).ToString + "," + Min60(CursorX).ToString
                    objWriter.WriteLine(outStr)
                Next

                ' The DXF flag, its file and the drawing extents are written whether or not a DXF
                ' background is on.
                objWriter.WriteLine(DXFBackOn)
                objWriter.WriteLine(DXFFilename)
                objWriter.WriteLine(DXFFilePath)
                objWriter.WriteLine(xMin)
                objWriter.WriteLine(xMax)
                objWriter.WriteLine(yMin)
                objWriter.WriteLine(yMax)

                objWriter.WriteLine("Image Maps")
                ' The image-map flag is saved on its own. The bitmap is rendered only when the
                ' image map is the only background in use.
                objWriter.WriteLine(BackMapOn)
                If BackMapOn = True And DXFBackOn = False And XMLBackOn = False Then
                    ' If the export fails, the error is dropped and the save carries on, still
                    ' writing the bitmap name and path lines below.
                    Try
                        ' TrimEnd strips every trailing copy of the character. "site.sws" becomes
                        ' "site.sw", then "site.s", then "site.", and the appended text gives
                        ' "site.bmp".
                        BGImageFilename = SwsFilename.TrimEnd("s"c)
                        BGImageFilename = BGImageFilename.TrimEnd("w"c)
                        BGImageFilename = BGImageFilename.TrimEnd("s"c)
                        BGImageFilename = BGImageFilename & "bmp"
                        ' The path goes through the same trimming, so the bitmap lands in the
                        ' project file's folder with the same base name.
                        BGImageFilePath = SwsFilePath.TrimEnd("s"c)
                        BGImageFilePath = BGImageFilePath.TrimEnd("w"c)
                        BGImageFilePath = BGImageFilePath.TrimEnd("s"c)
                        BGImageFilePath = BGImageFilePath & "bmp"
                        Dim renderTarget As RenderTargetBitmap
                        Dim dv As DrawingVisual
                        Dim dc As System.Windows.Media.DrawingContext
                        ' The bitmap matches the canvas's current size at 96 DPI. CInt rounds
                        ' fractional sizes, and a canvas that has not been laid out has a size of
                        ' zero.
                        renderTarget = New RenderTargetBitmap(CInt(Canvas1.ActualWidth), CInt(Canvas1.ActualHeight), 96, 96, PixelFormats.Pbgra32)
                        dv = New DrawingVisual()
                        dc = dv.RenderOpen()
                        ' Only the canvas Background brush is painted into a canvas-sized
                        ' rectangle. Shapes and children on the canvas are not part of the image.
                        dc.DrawRectangle(Canvas1.Background, Nothing, New System.Windows.Rect(0, 0, Canvas1.ActualWidth, Canvas1.ActualHeight))
                        dc.Close()

                        ' The visual has to be closed before rendering, because an open
                        ' DrawingContext has not yet committed its content.
                        renderTarget.Render(dv)
                        ' FileMode.Create replaces any bitmap already at that path.
                        Using bitmapFile As FileStream = New FileStream(BGImageFilePath, FileMode.Create)
                            Dim bmpEncoder As New BmpBitmapEncoder()
                            bmpEncoder.Frames.Add(BitmapFrame.Create(renderTarget))
                            bmpEncoder.Save(bitmapFile)
                        End Using
                    Catch
                    End Try
                End If
                ' These lines hold whatever name and path are current, which is the previous value
                ' when the export block did not run.
                objWriter.WriteLine(BGImageFilename)
                objWriter.WriteLine(BGImageFilePath)

                ' The map extents are written after the image names whatever the background state.
                objWriter.WriteLine(MapxMin)
                objWriter.WriteLine(MapxMax)
                objWriter.WriteLine(MapyMin)
                objWriter.WriteLine(MapyMax)

                objWriter.WriteLine("Inlet Id and Line Id custom label locations --------------------")
                ' Each line gets four values: the inlet-label X and Y, then the line-label X and
                ' Y.
                For ConnectingScanIndex = 1 To LastLineNo
                    objWriter.WriteLine(InId(ConnectingScanIndex).X) 'end1
                    objWriter.WriteLine(InId(ConnectingScanIndex).Y)
                    objWriter.WriteLine(LnId(ConnectingScanIndex).X) 'end1
                    objWriter.WriteLine(LnId(ConnectingScanIndex).Y)
                Next

                objWriter.WriteLine("Runoff Ids --------------------")
                ' One runoff id per line, with no count written, since LastLineNo already fixes
                ' the length.
                For ConnectingScanIndex = 1 To LastLineNo
                    objWriter.WriteLine(RnId(ConnectingScanIndex))
                Next

                'crossing values   5.5.20
                objWriter.WriteLine("Crossing Data --------------------")
                ' A single crossing record of 11 values is written even when Crossing.Exist is
                ' false.
                objWriter.WriteLine(Crossing.Exist)
                objWriter.WriteLine(Crossing.Id)
                objWriter.WriteLine(Crossing.X1)
                objWriter.WriteLine(Crossing.Y1)
                objWriter.WriteLine(Crossing.Z1)
                objWriter.WriteLine(Crossing.X2)
                objWriter.WriteLine(Crossing.Y2)
                objWriter.WriteLine(Crossing.Z2)
                objWriter.WriteLine(Crossing.Shape)
                objWriter.WriteLine(Crossing.Wid)
                objWriter.WriteLine(Crossing.Ht)

                'Diversions  6.1
                objWriter.WriteLine("Diversions --------------------")
                ' Two values per line: the diversion flag and its mate line.
                For ConnectingScanIndex = 1 To LastLineNo
                    objWriter.WriteLine(IsDiversion(ConnectingScanIndex))
                    objWriter.WriteLine(DivMateLine(ConnectingScanIndex))
                Next

                'pipe color
                objWriter.WriteLine("Pipe Color 0-Concrete, 1-Metal, 2-HDPE")
                ' The pipe colour comes from the user settings rather than project fields, but is
                ' stored in the project file.
                objWriter.WriteLine(My.Settings.SettingPipeColor)

                'new Surface 11/13/2019
                objWriter.WriteLine("TIN Surface Proposed --------------------")
                ' The flag is always written. The surface block follows only when it is True.
                objWriter.WriteLine(SurfaceON)
                If SurfaceON = True Then
                    ' UBound gives the last index, and the loops start at 1. For example, an array
                    ' declared to index 120 writes the count 120 and points 1 to 120.
                    Dim LtL As Integer = UBound(TINary3d)    'end of 3dpts()
                    Dim NOF As Integer = UBound(TINOrder)    'end of fac() 
                    objWriter.WriteLine(SurfName)
                    objWriter.WriteLine("Surface Drawing Extents")
                    objWriter.WriteLine(xMin3d)
                    objWriter.WriteLine(yMin3d)
                    objWriter.WriteLine(xMax3d)
                    objWriter.WriteLine(yMax3d)
                    objWriter.WriteLine("Points as Id X Y Z")
                    objWriter.WriteLine(LtL)
                    'Write Surface 3dpts()
                    For ConnectingScanIndex = 1 To LtL
                        ' Each point row is "id X Y Z" separated by spaces, where the id is just
                        ' the loop index.
                        spts = ConnectingScanIndex.ToString & " " & TINary3d(ConnectingScanIndex).X & " " & TINary3d(ConnectingScanIndex).Y & " " & TINary3d(ConnectingScanIndex).Z
                        objWriter.WriteLine(spts)    'delminated with space
                    Next

                    objWriter.WriteLine("Faces as PtNo1 PtNo2 PtNo3")
                    objWriter.WriteLine(NOF)
                    'Write Surface fact() Defining Surface Faces Verticies    1 based 
                    For ConnectingScanIndex = 1 To NOF
                        ' The three components of each face entry hold the vertex point numbers,
                        ' which are 1-based like the point ids above.
                        spts = TINOrder(ConnectingScanIndex).X & " " & TINOrder(ConnectingScanIndex).Y & " " & TINOrder(ConnectingScanIndex).Z
                        objWriter.WriteLine(spts)
                    Next

                    'line begin end pts thru intersecting surface   
                    objWriter.WriteLine("Intermediate Ground Pts as Sta Elev")
                    ' Each line gets a header followed by station-elevation pairs from slot 0
                    ' onward.
                    For ConnectingScanIndex = 1 To LastLineNo
                        objWriter.WriteLine("Line No " + ConnectingScanIndex.ToString + " --------------------")
                        For CursorX = 0 To MaxGndPts
                            ' The first pair that is exactly 0 0 ends the list and writes "End". A
                            ' real point at station 0 and elevation 0 therefore also ends it, and
                            ' when every slot up to MaxGndPts is filled, no "End" line is written.
                            If ProfileStations(ConnectingScanIndex, CursorX) = 0 And ProfileElevations(ConnectingScanIndex, CursorX) = 0 Then
                                objWriter.WriteLine("End")
                                Exit For
                            Else
                                spts = ProfileStations(ConnectingScanIndex, CursorX) & " " & ProfileElevations(ConnectingScanIndex, CursorX)
                                objWriter.WriteLine(spts)
                            End If
                        Next
                    Next

                    'surface color
                    objWriter.WriteLine(TINColorPcmb.SelectedIndex)
                    ' Visibility is stored as the word Visible or Hidden, after the colour combo
                    ' index.
                    If TINVisibility.IsChecked Then
                        objWriter.WriteLine("Visible")
                    Else
                        objWriter.WriteLine("Hidden")
                    End If
                End If

                'new XML background 11/13/2019
                objWriter.WriteLine("LandXML Background --------------------")
                ' The LandXML block follows only when this flag is True.
                objWriter.WriteLine(XMLBackOn)
                If XMLBackOn = True Then
                    objWriter.WriteLine(XMLMinX)
                    objWriter.WriteLine(XMLMinY)
                    objWriter.WriteLine(XMLMaxX)
                    objWriter.WriteLine(XMLMaxY)

                    ' Counts come from the second dimension. The first index selects the start (1)
                    ' or end (2) point of each line element.
                    Dim NOL = UBound(XMLL, 2)   'number of lines
                    objWriter.WriteLine("Line Elements")
                    objWriter.WriteLine(NOL)
                    For CursorX = 1 To NOL
                        objWriter.WriteLine(XMLL(1, CursorX).X)
                        objWriter.WriteLine(XMLL(1, CursorX).Y)
                        objWriter.WriteLine(XMLL(2, CursorX).X)
                        objWriter.WriteLine(XMLL(2, CursorX).Y)
                    Next
                    ' Each curve element is written as seven consecutive values from the first
                    ' dimension.
                    Dim NOC = UBound(XMLC, 2)   'number of curves   6.0.29
                    objWriter.WriteLine("Curve Elements")
                    objWriter.WriteLine(NOC)
                    For CursorX = 1 To NOC
                        objWriter.WriteLine(XMLC(1, CursorX))
                        objWriter.WriteLine(XMLC(2, CursorX))
                        objWriter.WriteLine(XMLC(3, CursorX))
                        objWriter.WriteLine(XMLC(4, CursorX))
                        objWriter.WriteLine(XMLC(5, CursorX))
                        objWriter.WriteLine(XMLC(6, CursorX))
                        objWriter.WriteLine(XMLC(7, CursorX))
                    Next
                End If

                'data not visible in UI 6.2
                ' idf index
                objWriter.WriteLine(IDFIndex6)
                ' These IDF indices and RtnP have no divider line, so they can be found only by
                ' their position after the LandXML block.
                objWriter.WriteLine(IDFIndex8)

                objWriter.WriteLine(RtnP)

                'Headwall Inlet Edge
                objWriter.WriteLine("Headwall Inlet Edge --------------------")
                ' One headwall edge value per line.
                For ConnectingScanIndex = 1 To LastLineNo
                    objWriter.WriteLine(InlEdge(ConnectingScanIndex))
                Next

                'Outfall Structure Type
                objWriter.WriteLine("Outfall Structure Type --------------------")
                ' One outfall type per line.
                For ConnectingScanIndex = 1 To LastLineNo
                    objWriter.WriteLine(OutFallType(ConnectingScanIndex))
                Next

                'Saved profiles list
                objWriter.WriteLine("Saved Profiles List --------------------")
                Dim j As Integer
                Dim k2 As Integer
                j = 0
                k2 = 0
                ' Counting stops at the first empty name. In VB, comparing a String to Nothing
                ' also matches "", so an empty string stops it too, and any names after that gap
                ' are not saved.
                For ConnectingScanIndex = 1 To MaxSavedProfiles       'count number of profiles
                    If ProfName(ConnectingScanIndex) <> Nothing Then
                        j = j + 1
                    Else
                        Exit For
                    End If
                Next
                objWriter.WriteLine(j)
                For ConnectingScanIndex = 1 To j
                    objWriter.WriteLine(ProfName(ConnectingScanIndex))
                    k2 = 0
                    ' The count includes positive entries anywhere in the column, but the write
                    ' below takes the first k2 slots. The two agree when the saved line numbers
                    ' sit at the front of the column.
                    For ColumnIndex = 1 To MaxSelections   'count number of sefments per profile
                        If SelSetSaved(ColumnIndex, ConnectingScanIndex) > 0 Then
                            k2 = k2 + 1
                        End If
                    Next
                    ' Each profile is its name, a segment count, and then that many line numbers.
                    objWriter.WriteLine(k2)
                    For ColumnIndex = 1 To k2   'write each line number
                        objWriter.WriteLine(SelSetSaved(ColumnIndex, ConnectingScanIndex))
                    Next
                Next

                'existing Surface
                objWriter.WriteLine("TIN Surface Existing --------------------")
                ' The existing surface uses the same layout as the proposed surface above, but
                ' with the Ex arrays, extents and controls.
                objWriter.WriteLine(SurfaceONEx)
                If SurfaceONEx = True Then
                    Dim LtL As Integer = UBound(TINary3dEx)    'end of 3dpts()
                    Dim NOF As Integer = UBound(TINOrderEx)    'end of fac() 
                    objWriter.WriteLine(SurfNameEx)
                    objWriter.WriteLine("Surface Drawing Extents")
                    objWriter.WriteLine(xMin3dEx)
                    objWriter.WriteLine(yMin3dEx)
                    objWriter.WriteLine(xMax3dEx)
                    objWriter.WriteLine(yMax3dEx)
                    objWriter.WriteLine("Points as Id X Y Z")
                    objWriter.WriteLine(LtL)
                    'Write Surface 3dpts()
                    For ConnectingScanIndex = 1 To LtL
                        spts = ConnectingScanIndex.ToString & " " & TINary3dEx(ConnectingScanIndex).X & " " & TINary3dEx(ConnectingScanIndex).Y & " " & TINary3dEx(ConnectingScanIndex).Z
                        objWriter.WriteLine(spts)    'delminated with space
                    Next

                    objWriter.WriteLine("Faces as PtNo1 PtNo2 PtNo3")
                    objWriter.WriteLine(NOF)
                    'Write Surface fact() Defining Surface Faces Verticies    1 based 
                    For ConnectingScanIndex = 1 To NOF
                        spts = TINOrderEx(ConnectingScanIndex).X & " " & TINOrderEx(ConnectingScanIndex).Y & " " & TINOrderEx(ConnectingScanIndex).Z
                        objWriter.WriteLine(spts)
                    Next

                    'line begin end pts thru intersecting surface   '6.0.16
                    objWriter.WriteLine("Intermediate Ground Pts as Sta Elev")
                    For ConnectingScanIndex = 1 To LastLineNo
                        objWriter.WriteLine("Line No " + ConnectingScanIndex.ToString + " --------------------")
                        For CursorX = 0 To MaxGndPts
                            ' As above, an all-zero pair ends this line's list with "End".
                            If ProfileStationsEx(ConnectingScanIndex, CursorX) = 0 And ProfileElevationsEx(ConnectingScanIndex, CursorX) = 0 Then
                                objWriter.WriteLine("End")
                                Exit For
                            Else
                                spts = ProfileStationsEx(ConnectingScanIndex, CursorX) & " " & ProfileElevationsEx(ConnectingScanIndex, CursorX)
                                objWriter.WriteLine(spts)
                            End If
                        Next
                    Next

                    'surface color
                    objWriter.WriteLine(TINColorExcmb.SelectedIndex)
                    ' Visibility of the existing surface is saved as a word, after its colour
                    ' index.
                    If TINVisibilityEx.IsChecked Then
                        objWriter.WriteLine("Visible")
                    Else
                        objWriter.WriteLine("Hidden")
                    End If
                End If
                'ver 5.2 junction loss aashto or max loss for older projects opening
                objWriter.WriteLine("AASHTO Junction Loss Method --------------------")
                ' The three hydraulic option flags each follow their own divider.
                objWriter.WriteLine(UseAASHTO)

                objWriter.WriteLine("Suppress Junction Losses --------------------")
                objWriter.WriteLine(SuppressJL)

                objWriter.WriteLine("Compute Supercritical Profile --------------------")
                objWriter.WriteLine(ComputeSuper)
                objWriter.WriteLine("Headwalls With Weirs --------------------")
                ' Weir values are written only for lines whose inlet type is 7, so this section's
                ' length depends on how many such lines there are.
                For ConnectingScanIndex = 1 To LastLineNo
                    If Inltype(ConnectingScanIndex) = 7 Then  'weir
                        objWriter.WriteLine(WeirOvertop(ConnectingScanIndex))
                        objWriter.WriteLine(WeirElev(ConnectingScanIndex))
                        objWriter.WriteLine(WeirLen(ConnectingScanIndex))
                    End If
                Next

                'syle - drawn drainage area
                objWriter.WriteLine("Drawn Drainage Areas --------------------")
                For ColumnIndex = 1 To LastLineNo
                    ' Format pads the number to three digits, for example "Line No 007".
                    objWriter.WriteLine("Line No " + Format(ColumnIndex, "000"))
                    ' Slot 0 of each drainage area stores its point count in X. The points
                    ' themselves start at slot 1.
                    objWriter.WriteLine(DrainArea(ColumnIndex, 0).X)    ' number of points 
                    ' A count of zero writes only the header and the count for that line.
                    For ConnectingScanIndex = 1 To DrainArea(ColumnIndex, 0).X
                        objWriter.WriteLine(DrainArea(ColumnIndex, ConnectingScanIndex).X)
                        objWriter.WriteLine(DrainArea(ColumnIndex, ConnectingScanIndex).Y)
                    Next
                Next

                objWriter.Close()
            End Using

            ' Runs only after the file has been fully written and closed, because an exception
            ' skips it.
            UpdateMRF()
        Catch ex As Exception
            ' The error message is shown and the method returns, so the title and unsaved flag
            ' stay as they were.
            MsgBox(ex.Message)
            Exit Sub
        Finally
        End Try

        ' Runs only after success; a failed write returns from the Catch, so the project stays
        ' marked unsaved.
        INeedSaved.ProjectFile = False
        ' The title is rebuilt from the saved file name, so it reflects the file just written.
        Me.Title = SwsFilename + " - " + ProdName + AppVersion
    End Sub

End Class
