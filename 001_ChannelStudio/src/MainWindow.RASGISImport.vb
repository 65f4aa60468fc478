' Imports one named reach and its cross-sections from a HEC-RAS export text file into the window's
' shared reach and section arrays, then redraws the plan. ImportRASGIS reads the file twice. The
' first pass collects the centerline points of the reach whose ID matches ImportReachID and turns
' them into chained reach segments. If the user agrees, the second pass reads the header count and
' each cross-section of that reach. CountReachSections runs between the passes so that sections
' can be numbered from the end of the reach as they are read. The imported values are then scaled
' from fractions to stations, reversed and given default reach lengths.
Imports System.IO

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.Win32
Imports System.Math
Imports C1.WPF.FlexGrid
Imports System.Globalization.CultureInfo
Imports System.Windows.Markup

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Both passes open the same file with FreeFile/FileOpen, and each pass has its own Try. An
    ''' error in either pass shows a message and resets the section count before leaving; the first
    ''' pass also resets the reach count and ImportType. Reach, section and drawing state are class
    ''' fields shared with the drawing routines, so they are overwritten in place as the file is
    ''' read rather than returned.
    ''' </summary>
    Public Sub ImportRASGIS(ByVal filename As String)


        Dim FFile As Integer
        Dim LineS As String
        Dim Delimiter() As String

        Dim CntRch As Integer = 0
        Dim NwReach As Integer = 0
        Dim ReachNm As String = ""
        Dim StnSec As Integer = 0
        Dim SngVar As Single
        Dim P1 As System.Windows.Point
        Dim P2 As System.Windows.Point
        Dim Xdist As Double
        Dim Ydist As Double
        Dim Dist2nd As Double
        Dim JD0 As Double
        Dim JD1 As Double


        'first pass to load stream reach(es)
        Try
            FFile = FreeFile()
            FileOpen(FFile, filename, OpenMode.Input)

            ' Index 0 is never filled; centerline point k is stored at index k, so after N points
            ' the arrays have N + 1 slots.
            Dim XcrdStRSt(0) As Double
            Dim YcrdStRSt(0) As Double


            TotRch = 0

            Do While EOF(FFile) <> True
                'Import header information
                LineS = LineInput(FFile)
                ' Both the spaced and the unspaced spelling of the block marker are accepted, and
                ' lines before the marker are skipped.
                If LineS.Contains("BEGIN STREAM NETWORK") Or LineS.Contains("BEGINSTREAMNETWORK") Then
                    Do
                        'Get first header line here
                        LineS = LineInput(FFile)
                        ' Reaching the end marker before any REACH: line leaves TotRch at 0, which
                        ' becomes -1 below and takes the failure branch.
                        If LineS.Contains("END STREAM NETWORK") Or LineS.Contains("ENDSTREAMNETWORK") Then
                            Exit Do
                        End If
                        ' Once a REACH: line is seen, the inner loop keeps reading across later
                        ' REACH: records until it finds the centerline of the wanted reach. It
                        ' never looks for the network end marker, so an ImportReachID that matches
                        ' nothing reads past the end of the file and lands in the Catch below.
                        If LineS.StartsWith("REACH:") Then
                            Do
                                LineS = LineInput(FFile)
                                Delimiter = LineS.Split(":")
                                ' ReachNm holds the most recent REACH ID read, so a CENTERLINE:
                                ' line is taken only when it follows the ID equal to
                                ' ImportReachID, with leading spaces trimmed on both sides.
                                If Delimiter(0).Contains("REACH ID") Then
                                    ReachNm = Delimiter(1).TrimStart
                                ElseIf LineS.TrimStart = "CENTERLINE:" And ReachNm = ImportReachID.TrimStart Then
                                    'Process centerline points to draw reach
                                    Do
                                        LineS = LineInput(FFile)
                                        LineS = LineS.TrimStart
                                        ' Any trimmed line starting with END closes the point
                                        ' list.
                                        If LineS.StartsWith("END") Then
                                            Exit Do

                                        Else
                                            ' Each centerline line is X,Y; Val reads the leading
                                            ' number of each part and gives 0 for text it cannot
                                            ' read.
                                            Delimiter = LineS.Split(",")
                                            CntRch += 1
                                            TotRch = CntRch
                                            ' The arrays grow by one slot per point, so point k
                                            ' sits at index k.
                                            ReDim Preserve XcrdStRSt(TotRch)
                                            ReDim Preserve YcrdStRSt(TotRch)
                                            XcrdStRSt(TotRch) = Val(Delimiter(0))
                                            YcrdStRSt(TotRch) = Val(Delimiter(1))
                                        End If
                                        ' The import is abandoned as soon as the stored point
                                        ' count reaches MaxRch, so at most MaxRch - 1 points are
                                        ' accepted; TotRch is reset so no partial reach is kept.
                                        If TotRch = MaxRch Then
                                            Msg = "This file exceeded the maximum number of allowed reaches. Cannot import."
                                            MessageBox.Show(Msg, "File Exceeds " + MaxRch.ToString + " Allowed Reaches", MessageBoxButton.OK)
                                            FileClose(FFile)
                                            TotRch = 0
                                            Exit Sub
                                        End If
                                    Loop
                                    Exit Do
                                End If
                            Loop
                            Exit Do
                        End If
                    Loop
                    ' Points become segments in reverse file order: the last point read is the RD
                    ' point of segment 1, which has no DnsRn link (0).
                    XcrdRD(1) = XcrdStRSt(TotRch)
                    YcrdRD(1) = YcrdStRSt(TotRch)
                    DnsRn(1) = 0
                    NwReach = TotRch
                    ' N points give N - 1 segments; NwReach keeps N for the index arithmetic
                    ' below.
                    TotRch -= 1
                    ' For points P1..P4, segment 1 gets R = P3 and RD = P4, segment 2 gets R = P2
                    ' and RD = P3, and segment 3 gets R = P1 and RD = P2.
                    For X = 1 To TotRch
                        XcrdR(X) = XcrdStRSt(NwReach - X)
                        YcrdR(X) = YcrdStRSt(NwReach - X)
                    Next
                    ' Each segment from 2 on links to the segment before it through DnsRn and
                    ' takes that segment's R point as its own RD point, so consecutive segments
                    ' share an end point.
                    For RchNo = 2 To TotRch
                        DnsRn(RchNo) = RchNo - 1
                        XcrdRD(RchNo) = XcrdR(DnsRn(RchNo))
                        YcrdRD(RchNo) = YcrdR(DnsRn(RchNo))
                    Next
                    ' After each compute call, the segment's length and bearing are copied from
                    ' Rlc and BearingR, its angle and XCrdRPI/YCrdRPI are zeroed, and it is tagged
                    ' with the reach name.
                    For RchNo = 1 To TotRch
                        Call ComputeReachLength(RchNo)
                        ChRlc(RchNo) = Rlc(RchNo)
                        Call ComputeBearingAngle(RchNo, RchNo)
                        BearingRPt(RchNo) = BearingR(RchNo)
                        AngRPt(RchNo) = 0
                        XCrdRPI(RchNo) = 0
                        YCrdRPI(RchNo) = 0
                        ReachId(RchNo) = ReachNm
                    Next
                    ' Only the first stream network block is read; the outer loop ends here.
                    Exit Do
                End If
            Loop
            FileClose(FFile)

            'Set overall drawing dimensions 
            If TotRch > 0 Then
                RchNo = 0
                ' Skip(1) leaves out the unused slot 0, so only segments 1..TotRch are summed;
                ' lengths 100, 200 and 300 with StaInc 60 give RInc = 0.1.
                RInc = StaInc / ChRlc.Skip(1).Take(TotRch).Sum()     'the sampling step of GetRiverStation, as ButReachOk sets it
                DrawingExtents()
                If OverBThickness > 0 Then
                    'don't refresh plan to adjust to new drawing size --overbanks will be set to zero 
                    'and refresh plan will be called
                    OverBThickness = 0
                    SliderChWid.Value = OverBThickness
                Else
                    Call RefreshPlan()
                End If
                ' ReachNm here is the ID that matched ImportReachID, and it is reused to select
                ' cross-sections in the second pass.
                Msg = TotRch.ToString + " Reach segments named " + ReachNm + " were imported."
                Msg += vbCr + vbCr + "Would you like to import Cross-Sections?"
                ' Yes falls through to the cross-section pass; No keeps the imported reach, and
                ' only the Finally runs.
                Dim Result = System.Windows.MessageBox.Show(Msg, "Success!", MessageBoxButton.YesNo)
                Select Case Result
                    Case MessageBoxResult.No
                        Exit Sub
                    Case MessageBoxResult.Yes
                End Select
            Else
                TotRch = 0
                TotSec = 0
                Msg = "There was a problem importing the Reaches."
                MessageBox.Show(Msg, "Import Not Successfull", MessageBoxButton.OK)
                ImportType = ""
                Exit Sub
            End If

        Catch ex As Exception
            ' Any read or parse error in the first pass, including reading past the end of the
            ' file, zeroes the reach and section counts and ImportType; the coordinate arrays
            ' themselves are not cleared.
            TotRch = 0
            TotSec = 0
            Msg = "There was a problem importing the Reaches."
            MessageBox.Show(Msg, "Import Not Successfull", MessageBoxButton.OK)
            ImportType = ""
            Exit Sub
        Finally
            ' The Finally also closes the handle on the early exits above.
            FileClose(FFile)
        End Try
        Dim NumSec As Integer
        ' parse file header lines at only at start of file

        Try
            ' The number of sections carrying the reach name is counted before any are read and
            ' capped at MaxSec; with 10 matching sections RchSecs is 10, and the first match read
            ' goes to slot 10.
            Dim RchSecs As Integer = Min(CountReachSections(filename, ReachNm), MaxSec)
            'open import file to load channels and coordinates to class arrays
            FFile = FreeFile()
            FileOpen(FFile, filename, OpenMode.Input)

            NumSec = 0
            Do While EOF(FFile) <> True

                ' The header is searched for only while NumSec is still 0, so once the count is
                ' known, later iterations go straight to the cross-section search.
                If NumSec = 0 Then
                    'Don't get header if already done
getheader:
                    ' Lines are skipped until BEGIN HEADER:, then header lines are skipped until
                    ' NUMBER OF CROSS-SECTIONS; a header without that line reads to the end of the
                    ' file and ends in the Catch.
                    LineS = LineInput(FFile)
                    If LineS = "BEGIN HEADER:" Then
gethdrnxt:
                        LineS = LineInput(FFile)
                        Delimiter = LineS.Split(":")
                        If Delimiter(0).TrimStart = "NUMBER OF CROSS-SECTIONS" Then
                            NumSec = Val(Delimiter(1))
                        Else
                            GoTo gethdrnxt
                        End If
                        ' After the count is found, control returns to getheader, which reads and
                        ' drops one more line and then passes because NumSec is now above 0.
                        GoTo getheader
                    ElseIf LineS = "END HEADER:" Or NumSec > 0 Then
                        'have what we need
                    Else
                        GoTo getheader
                    End If

                    'First use NumSec to make sure we have enough room in our arrays
                    If NumSec > MaxSec Then
                        ' NumSec is the header's count for the whole file, not just this reach, so
                        ' a file with more than MaxSec sections in total is refused even when the
                        ' chosen reach has fewer.
                        Msg = "This file exceeded the maximum number of allowed cross-sections. Cannot import."
                        MessageBox.Show(Msg, "File Exceeds " + MaxSec.ToString + " Allowed Sections", MessageBoxButton.OK)
                        FileClose(FFile)
                        Exit Sub
                    End If
                End If

                'import cross-section data 
                LineS = LineInput(FFile)
                ' Only the first BEGIN CROSS-SECTIONS: block is read; TotSec, StnSec and SecNo
                ' restart at 0 here.
                If LineS.Contains("BEGIN CROSS-SECTIONS:") Then
                    StnSec = 0
                    TotSec = 0
                    SecNo = 0
                    Dim CntSecPts As Integer = 0
                    Do
                        LineS = LineInput(FFile)
                        ' The test needs the colon right after CROSS-SECTION, so the plural
                        ' BEGIN/END CROSS-SECTIONS: markers do not match it.
                        If LineS.Contains("CROSS-SECTION:") Then
                            'Check to see if we have enough room in our array
                            If TotSec = MaxSec Then
                                ' Sections already read are kept, and the post-processing below
                                ' still runs on them.
                                Msg = "The maximum number of allowed cross-sections has been reached."
                                MessageBox.Show(Msg, "File Exceeds " + MaxSec.ToString + " Allowed Sections", MessageBoxButton.OK)
                                Exit Do
                            End If
                            Do
nextline:
                                ' A section's fields are read one line at a time. REACH ID has to
                                ' come before the other fields because SecNo is set only when the
                                ' ID matches. The loop ends at SURFACE LINE, so fields after it
                                ' are not read.
                                LineS = LineInput(FFile)
                                Delimiter = LineS.Split(":")
                                Select Case Delimiter(0).TrimStart
                                    ' A non-matching ID leaves this loop; the rest of that
                                    ' section's lines are skipped by the outer loop, which reacts
                                    ' only to CROSS-SECTION: and END CROSS-SECTIONS:.
                                    Case "REACH ID"
                                        'Check to see if we are done with this reach
                                        If Delimiter(1).TrimStart = ReachNm Then
                                            ' StnSec counts matched sections. Because RchSecs
                                            ' comes from the same count, SecNo runs from RchSecs
                                            ' down to 1 and reaches 1 when every matching section
                                            ' has been read.
                                            StnSec += 1
                                            TotSec = StnSec
                                            ' Sections are numbered from the end. With 10
                                            ' sections in the reach, the first matching section in
                                            ' the file goes to slot 10, the second to slot 9, and
                                            ' so on.
                                            SecNo = (RchSecs + 1 - StnSec)
                                            'set some defaults
                                            ChType(SecNo) = 0
                                            ' ChType stays 0 unless a SURFACE LINE follows for
                                            ' this section, which sets it to 1.
                                            SectionType(SecNo) = "Channel"
                                        Else
                                            'This is the end of the current reach
                                            Exit Do
                                        End If
                                    Case "STATION"
                                        ' CInt rounds the station to a whole number, with halves
                                        ' going to even: 1234.6 becomes 1235 and 1234.5 becomes
                                        ' 1234.
                                        SngVar = CInt(Val(Delimiter(1)))
                                        SetSectionsRASGIS(SngVar)
                                        RiverSta(SecNo) = SngVar
                                    Case "BANK POSITIONS"
                                        'bank positions were exported as Y coordinate stations from HEC-RAS Cross-Section Station/Elevation
                                        If ImpBankPos = True Then
                                            LineS = Delimiter(1)
                                            Delimiter = LineS.Split(",")
                                            ' Exactly two values are needed. They are multiplied
                                            ' later by FindMaxSta for the section, so 0.25,0.75
                                            ' with a value of 200 become 50 and 150.
                                            If UBound(Delimiter) = 1 Then
                                                BStaL(SecNo) = Val(Delimiter(0))
                                                BStaR(SecNo) = Val(Delimiter(1))
                                            Else
                                                'not station & elevation
                                            End If
                                        End If
                                    Case "REACH LENGTHS"
                                        'reach lengths were exported as Y coordinate stations from HEC-RAS Cross-Section Reach Length
                                        LineS = Delimiter(1)
                                        Delimiter = LineS.Split(",")
                                        ' Exactly three values are taken: left overbank, channel
                                        ' and right overbank. For sections from 2 on, a missing or
                                        ' non-positive channel length is filled from the station
                                        ' difference after reading.
                                        If UBound(Delimiter) = 2 Then
                                            'left
                                            RlLOB(SecNo) = Val(Delimiter(0))
                                            'main
                                            RlCh(SecNo) = Val(Delimiter(1))
                                            'right
                                            RlROB(SecNo) = Val(Delimiter(2))
                                        Else
                                            'not station & elevation
                                        End If
                                    Case "NVALUES"
                                        ' The three n-values sit on the three lines after the
                                        ' NVALUES key, each as two comma parts with the value
                                        ' second, so 0,0.06 stores 0.06. With ImpNValues off,
                                        ' those lines are not consumed here and pass through Case
                                        ' Else as unknown keys.
                                        If ImpNValues = True Then
                                            'nValues were exported as Y coordinate stations from HEC-RAS Cross-Section Roughness Values
                                            LineS = LineInput(FFile)
                                            Delimiter = LineS.Split(",")
                                            If UBound(Delimiter) = 1 Then
                                                'NvLOB = left
                                                NvLOB(SecNo) = Val(Delimiter(1))
                                            Else
                                                'not station & elevation
                                            End If
                                            LineS = LineInput(FFile)
                                            Delimiter = LineS.Split(",")
                                            If UBound(Delimiter) = 1 Then
                                                'NvCh = main
                                                NvCh(SecNo) = Val(Delimiter(1))
                                            Else
                                                'not station & elevation
                                            End If
                                            LineS = LineInput(FFile)
                                            Delimiter = LineS.Split(",")
                                            If UBound(Delimiter) = 1 Then
                                                'NvROB = right
                                                NvROB(SecNo) = Val(Delimiter(1))
                                            Else
                                                'not station & elevation
                                            End If
                                        End If
                                    Case "INEFFECTIVE POSITIONS"
                                        If ImpIneff = True Then
                                            'One left, up to two right (could be both right/ no left is unlikely, but possible)
                                            'Ineffective positions were exported as Y coordinate stations from HEC-RAS Cross-Section Ineffective Flow Areas
                                            LineS = LineInput(FFile)
                                            LineS = LineS.TrimStart
                                            ' The ineffective list can be empty; then its next
                                            ' line is the blocked header, and control jumps
                                            ' straight to the blocked handler.
                                            If LineS = "BLOCKED POSITIONS:" Then GoTo blkpos
                                            Delimiter = LineS.Split(",")
                                            ' A four-part line is read as an unused first part,
                                            ' start fraction, end fraction and elevation. An end
                                            ' of 1 makes it a right area from the start fraction;
                                            ' otherwise a start of 0 makes it a left area up to
                                            ' the end fraction. So 1,0.8,1,105.2 sets the right
                                            ' start to 0.8 and the elevation to 105.2. A line of
                                            ' any other shape is dropped, and reading resumes at
                                            ' the next key.
                                            If UBound(Delimiter) = 3 Then
                                                If Val(Delimiter(2)) = 1 Then
                                                    'right
                                                    StaInEffR(0, SecNo) = Val(Delimiter(1))
                                                    StaInEffR(1, SecNo) = Val(Delimiter(3))
                                                ElseIf Val(Delimiter(1)) = 0 Then
                                                    'left
                                                    StaInEffL(0, SecNo) = Val(Delimiter(2))
                                                    StaInEffL(1, SecNo) = Val(Delimiter(3))
                                                Else
                                                    'Bow section; not station & elevation
                                                End If
                                            Else
                                                'not station & elevation
                                                GoTo nextline
                                            End If
                                            ' At most two ineffective lines are read, and a second
                                            ' one on the same side overwrites the first.
                                            LineS = LineInput(FFile)
                                            LineS = LineS.TrimStart
                                            If LineS = "BLOCKED POSITIONS:" Then GoTo blkpos
                                            Delimiter = LineS.Split(",")
                                            If UBound(Delimiter) = 3 Then
                                                If Val(Delimiter(2)) = 1 Then
                                                    'right
                                                    StaInEffR(0, SecNo) = Val(Delimiter(1))
                                                    StaInEffR(1, SecNo) = Val(Delimiter(3))
                                                ElseIf Val(Delimiter(1)) = 0 Then
                                                    'left
                                                    StaInEffL(0, SecNo) = Val(Delimiter(2))
                                                    StaInEffL(1, SecNo) = Val(Delimiter(3))
                                                Else
                                                    'Bow section; not station & elevation
                                                End If
                                            Else
                                                'not station & elevation
                                                GoTo nextline
                                            End If
                                        End If
                                    Case "BLOCKED POSITIONS"
blkpos:
100:
                                        'Blocked obstructions were exported as Y coordinate stations from HEC-RAS Cross-Section Blocked Obstructions
                                        'Treat them as ineffective areas until we have an obstruction object
                                        If ImpIneff = True Then
                                            ' Blocked areas use the same four-part layout and the
                                            ' same ineffective arrays, but they also set InEffRB
                                            ' or InEffLB for their side, which plain ineffective
                                            ' lines do not. At most two lines are read here too.
                                            LineS = LineInput(FFile)
                                            Delimiter = LineS.Split(",")
                                            If UBound(Delimiter) = 3 Then
                                                If Val(Delimiter(2)) = 1 Then
                                                    'right
                                                    StaInEffR(0, SecNo) = Val(Delimiter(1))
                                                    StaInEffR(1, SecNo) = Val(Delimiter(3))
                                                    InEffRB(SecNo) = True
                                                ElseIf Val(Delimiter(1)) = 0 Then
                                                    'left
                                                    StaInEffL(0, SecNo) = Val(Delimiter(2))
                                                    StaInEffL(1, SecNo) = Val(Delimiter(3))
                                                    InEffLB(SecNo) = True
                                                Else
                                                    'Bow section; not station & elevation
                                                End If
                                            Else
                                                'not station & elevation
                                                GoTo nextline
                                            End If
                                            LineS = LineInput(FFile)
                                            Delimiter = LineS.Split(",")
                                            If UBound(Delimiter) = 3 Then
                                                If Val(Delimiter(2)) = 1 Then
                                                    'right
                                                    StaInEffR(0, SecNo) = Val(Delimiter(1))
                                                    StaInEffR(1, SecNo) = Val(Delimiter(3))
                                                    InEffRB(SecNo) = True
                                                ElseIf Val(Delimiter(1)) = 0 Then
                                                    'left
                                                    StaInEffL(0, SecNo) = Val(Delimiter(2))
                                                    StaInEffL(1, SecNo) = Val(Delimiter(3))
                                                    InEffLB(SecNo) = True
                                                Else
                                                    'Bow section; not station & elevation
                                                End If
                                            Else
                                                'not station & elevation
                                                GoTo nextline
                                            End If
                                        End If
                                    Case "SURFACE LINE"
                                        ' Surface points are read until a line that trims to END:;
                                        ' CntSecPts counts the points stored for this section and
                                        ' is zeroed for each section.
                                        CntSecPts = 0
                                        Do
                                            LineS = LineInput(FFile)
                                            Delimiter = LineS.Split(",")
                                            Select Case LineS.TrimStart
                                                Case "END:"
                                                    Exit Do
                                                Case Else
                                                    ' Lines with fewer than three comma parts are
                                                    ' ignored, as are points beyond MaxSecPts; point k
                                                    ' goes to StaEl row k as station and elevation.
                                                    If CntSecPts < MaxSecPts And UBound(Delimiter) >= 2 Then
                                                        'first point
                                                        If CntSecPts = 0 Then
                                                            ' The first point is the zero station of the
                                                            ' section; each line holds X, Y and elevation.
                                                            P1.X = Val(Delimiter(0))
                                                            P1.Y = Val(Delimiter(1))
                                                            StaEl(CntSecPts + 1, 0, SecNo) = 0
                                                            StaEl(CntSecPts + 1, 1, SecNo) = Val(Delimiter(2))
                                                            'Get channel station
                                                            Xdist = XcrdSCL(SecNo) - P1.X
                                                            ' CLSta is the straight-line distance from the
                                                            ' section's XcrdSCL/YcrdSCL point to the first
                                                            ' surface point; a gap of 30 in X and 40 in Y gives
                                                            ' 50.
                                                            Ydist = YcrdSCL(SecNo) - P1.Y
                                                            Dist2nd = Sqrt(Xdist * Xdist + Ydist * Ydist)
                                                            CLSta(SecNo) = Dist2nd
                                                        Else
                                                            P2.X = Val(Delimiter(0))
                                                            P2.Y = Val(Delimiter(1))
                                                            ' Stations after the first are straight-line
                                                            ' distances from the first point, not running
                                                            ' lengths along the line; a point at (103, 204) with
                                                            ' the first at (100, 200) gets station 5.
                                                            JD0 = P2.X - P1.X
                                                            JD1 = P2.Y - P1.Y
                                                            'Get cross-channel station
                                                            Dist2nd = Sqrt(JD0 * JD0 + JD1 * JD1)
                                                            StaEl(CntSecPts + 1, 0, SecNo) = Dist2nd
                                                            StaEl(CntSecPts + 1, 1, SecNo) = Val(Delimiter(2))
                                                        End If
                                                        CntSecPts += 1
                                                        'check the maxim number of points
                                                        If Not CntSecPts < MaxSecPts Then
                                                            Msg = "Cross-Section " + SecNo.ToString + " at Sta " + Format(RiverSta(SecNo), UnitFormat) + " exceeded the maximum allowed number of points."
                                                            Msg += vbCr + vbCr + "Click Ok to continue importing or Cancel."
                                                            Dim Result = System.Windows.MessageBox.Show(Msg, "Cross-Section Exceeds " + MaxSecPts.ToString + " Allowed Points", MessageBoxButton.OKCancel)
                                                            Select Case Result
                                                                Case MessageBoxResult.Cancel
                                                                    ' Cancel zeroes the section arrays for slots
                                                                    ' 1..TotSec and the section counters; the reach
                                                                    ' segments from the first pass are kept.
                                                                    For X = 1 To TotSec
                                                                        RiverSta(X) = 0
                                                                        RlLOB(X) = 0
                                                                        RlCh(X) = 0
                                                                        RlROB(X) = 0
                                                                        CLSta(X) = 0
                                                                        ChType(X) = 0
                                                                        For Y = 1 To MaxSecPts
                                                                            StaEl(Y, 0, X) = 0
                                                                            StaEl(Y, 1, X) = 0
                                                                        Next
                                                                    Next
                                                                    TotSec = 0
                                                                    SecNo = 0
                                                                    FileClose(FFile)
                                                                    Exit Sub
                                                            End Select
                                                        End If
                                                    End If
                                            End Select
                                        Loop
                                        ' A surface line that has been read marks the section
                                        ' complete and ends its field loop.
                                        ChType(SecNo) = 1
                                        If BStaR(SecNo) = 0 Then
                                            ' With no right bank read, the fraction 1, the largest
                                            ' station of this section, is used instead.
                                            BStaR(SecNo) = 1
                                        End If
                                        Exit Do
                                    Case Else
                                        'just move on to the next item to be processed
                                End Select
                            Loop
                        ElseIf LineS.TrimStart = "END CROSS-SECTIONS:" Then
                            ' The end marker stops the section loop.
                            Exit Do
                        End If
                    Loop
                    ' Only one cross-section block is processed; the outer file loop ends once it
                    ' has been read.
                    Exit Do
                End If
            Loop

            FileClose(FFile)

            ' ComputeChCoords works on the SecNo field, so SecNo is set before each call; the
            ' loops below use the SecNo field itself as their loop variable for the same reason.
            For Y = 1 To TotSec
                SecNo = Y
                ComputeChCoords()
            Next
            Dim ScaleL As Single

            'Bank station(s) exported in HEC-RAS Cross-Section Station/Elevation are values based on fraction of CL to no of bank stations
            ScaleL = 0
            ' Bank fractions become stations here, after the section points exist. BStaL 0.3 with
            ' a FindMaxSta of 250 becomes 75, and a right bank defaulted to 1 becomes 250.
            ' CheckSetOBSta then runs for the same SecNo.
            For SecNo = 1 To TotSec
                ScaleL = FindMaxSta(SecNo)
                BStaL(SecNo) = BStaL(SecNo) * ScaleL
                BStaR(SecNo) = BStaR(SecNo) * ScaleL
                CheckSetOBSta()
            Next

            'Ineffective positions exported in HEC-RAS Cross-Section Ineffective Flow Area Data as fraction of CL   
            For SecNo = 1 To TotSec
                ' Only the start station of each ineffective area is scaled; element 1 holds an
                ' elevation and is only capped.
                ScaleL = FindMaxSta(SecNo)
                StaInEffR(0, SecNo) = StaInEffR(0, SecNo) * ScaleL
                ' Right ineffective elevations above MaxElevRt are lowered to MaxElevRt.
                If StaInEffR(1, SecNo) > MaxElevRt Then
                    StaInEffR(1, SecNo) = MaxElevRt
                End If
                StaInEffL(0, SecNo) = StaInEffL(0, SecNo) * ScaleL
                'left elevation gets set not in effect when overbank or bank stations were changed; set to ch bottom
                If StaInEffL(1, SecNo) > StaEl(1, 1, SecNo) Then
                    ' This runs before ReverseCrossSectionPts, so StaEl row 1 is still the first
                    ' point of the file's surface line.
                    StaInEffL(1, SecNo) = StaEl(1, 1, SecNo)
                End If
            Next

            'Cross-Sections exported in HEC-RAS Cross-Section Station/Elevation are from left to right
            SecNo = 0
            ' Points are reversed only after all the scaling, which relies on the file's
            ' left-to-right order.
            For SecNo = 1 To TotSec
                ReverseCrossSectionPts()
            Next
            ' Section 1, the last matching section in the file, gets no reach lengths.
            RlCh(1) = 0
            RlLOB(1) = 0
            RlROB(1) = 0
            ' For later sections, a non-positive channel length is replaced in all three lengths
            ' by the station gap to the section below; stations 1200 and 1500 for sections 1 and 2
            ' give 300.
            For SecNo = 2 To TotSec
                If RlCh(SecNo) <= 0 Then
                    RlCh(SecNo) = RiverSta(SecNo) - RiverSta((SecNo - 1))
                    RlLOB(SecNo) = RlCh(SecNo)
                    RlROB(SecNo) = RlCh(SecNo)
                End If
            Next
            SecNo = 0
            Call RefreshPlan()

            'Any successful changes to grid must be followed by the above line
            Msg = TotSec.ToString + " Cross-Sections were imported."
            Msg += vbCr + vbCr + "Adjust the Drawing's Reach Width and Section No. sizes using Model Drawing Preference Sliders."
            MessageBox.Show(Msg, "You're All Set!", MessageBoxButton.OK)


        Catch ex As Exception
            ' An error in the second pass keeps the imported reach but sets TotSec to 0; section
            ' arrays filled so far are not cleared.
            TotSec = 0

            Msg = "There was a problem importing the Cross-Sections."
            MessageBox.Show(Msg, "Ooops!", MessageBoxButton.OK)


        Finally
            FileClose(FFile)
        End Try

    End Sub

    ''' <summary>
    ''' Counts REACH ID lines naming reachName inside the first cross-section block, using the same
    ''' trimmed match as the import loop, so ImportRASGIS can number sections from the count down to
    ''' 1.
    ''' </summary>
    Private Function CountReachSections(ByVal filename As String, ByVal reachName As String) As Integer
        Dim Count As Integer = 0
        Dim InSecs As Boolean = False
        For Each Ln As String In File.ReadAllLines(filename, System.Text.Encoding.Default)   'the encoding LineInput reads with
            If Ln.Contains("BEGIN CROSS-SECTIONS:") Then
                InSecs = True
            ElseIf InSecs And Ln.TrimStart = "END CROSS-SECTIONS:" Then
                Exit For
            ElseIf InSecs Then
                Dim Parts() As String = Ln.Split(":")
                ' Split always returns at least one part; the length check guards a REACH ID line
                ' that has no colon.
                If Parts(0).TrimStart = "REACH ID" AndAlso Parts.Length > 1 AndAlso Parts(1).TrimStart = reachName Then
                    Count += 1
                End If
            End If
        Next
        ' Returns 0 when the file has no cross-section block or no section of the reach.
        Return Count
    End Function

End Class
