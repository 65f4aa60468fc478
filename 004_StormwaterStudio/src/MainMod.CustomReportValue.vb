' GetCustomRepValue turns one cell of a user-defined report into display text. It looks up the
' column heading in CustomColName for the given report and column, then reads the module-level
' per-line arrays at the requested line and formats the value with the shared format strings such
' as UnitFormat and InchmmFormat. Many inlet columns depend on the Inltype code, whose labels are
' listed under "Junction Type": 0 MH through 7 Hdwall and 8 None. When a column does not apply,
' the cell shows "....", "n/a" or an empty string. The function computes nothing hydraulic itself,
' so the arrays must already hold results, and only a few columns check ResultsAreCurrent.
Imports System.Math
Imports Microsoft.VisualBasic

Partial Module MainMod
#Region "Custom Report Support"

    ''' <summary>
    ''' Rep and col pick the heading through CustomColName(Rep, col, 0), and line indexes every
    ''' per-line array. str starts as "", so a nested Select that matches no code leaves the cell
    ''' empty. For example, an Inltype outside 0–8 under "Junction Type" or "Curb Length" gives an
    ''' empty cell rather than "....".
    ''' </summary>
    Public Function GetCustomRepValue(ByVal Rep As Integer, ByVal col As Integer, ByVal line As Integer) As String
        Dim str As String = ""

        ' Headings are matched as exact strings. Some headings share one output, such as "Area Id"
        ' and "Runoff Id", or "Downstream Line No." and "To Line". Any heading not listed falls to
        ' the final Case Else and shows "....".
        Select Case CustomColName(Rep, col, 0)
            Case "Area Id" : str = RnId(line)
            Case "Runoff Id" : str = RnId(line)
            Case "Area Dn" : str = Format(ArDn(line), UnitFormat)
            Case "Area Up" : str = Format(ArUp(line), UnitFormat)
            Case "Benching"
                ' This writes the default DBenching back into the Benching array, so an empty
                ' entry stays filled after the report is built, not just for this cell.
                If Benching(line) = "" Then Benching(line) = DBenching
                Select Case Benching(line)
                    Case "Depressed" : str = "Depr"
                    Case "Flat" : str = "Flat"
                    Case "Half Benched" : str = "Half"
                    Case "Full Benched" : str = "Full"
                    Case "Improved" : str = "Impr"
                End Select
                ' For headwall (7) and no-junction (8) types, and for channel lines (LType 3), the
                ' benching abbreviation chosen above is replaced with "....".
                If Inltype(line) = 7 Or Inltype(line) = 8 Or LType(line) = 3 Then str = "...."
            Case "Bypass Line No."
                ' A nonzero DnInl is printed as the line that receives bypass flow. When it is
                ' zero, an inlet reports "Sag" or "Offsite" depending on InlSag, and MH, Hdwall
                ' and None report "n/a".
                Select Case DnInl(line)
                    Case 0
                        Select Case Inltype(line)
                            Case 0, 7, 8 : str = "n/a"
                            Case Else
                                If InlSag(line) = 1 Then
                                    str = "Sag"
                                Else
                                    str = "Offsite"
                                End If
                        End Select
                    Case Else : str = Format(DnInl(line), "##0")
                End Select
            Case "Capacity"
                ' A negative invert slope makes the capacity "n/a", and the same test gates
                ' "Capacity %" below.
                If SLInv(line) < 0 Then str = "n/a" Else str = Format(QCap(line), UnitFormat)
            Case "Capacity %"
                ' The result is flow as a percent of capacity, e.g. QCh 6 and QCap 8 give "75".
                ' The QCap = 0 test keeps the division from running on a zero capacity.
                If SLInv(line) < 0 Or QCap(line) = 0 Then str = "n/a" Else str = Format(QCh(line) / QCap(line) * 100, "0")
            Case "Clogging Factor"
                ' Clogging factors are global settings rather than per-line values, picked by
                ' inlet type and by sag versus on-grade. A combination inlet (3) shows one value
                ' when the curb and grate factors agree, and both otherwise, e.g. "10/50".
                Select Case Inltype(line)
                    Case 1, 4
                        If InlSag(line) = 1 Then
                            str = ClogCurbSag.ToString
                        Else
                            str = ClogCurb.ToString
                        End If
                    Case 2, 5
                        If InlSag(line) = 1 Then
                            str = ClogGrateSag.ToString
                        Else
                            str = ClogGrate.ToString
                        End If
                    Case 3
                        If InlSag(line) = 1 Then
                            If ClogCurbSag = ClogGrateSag Then
                                str = ClogCurbSag.ToString
                            Else
                                str = ClogCurbSag.ToString & "/" & ClogGrateSag.ToString
                            End If
                        Else
                            If ClogCurb = ClogGrate Then
                                str = ClogCurb.ToString
                            Else
                                str = ClogCurb.ToString & "/" & ClogGrate.ToString
                            End If
                        End If
                    Case 0, 6, 7, 8 : str = "...."
                End Select
            ' Cover is ground minus invert minus rise, e.g. 105.00 − 100.00 − 1.50 = 3.50. A
            ' ground elevation of zero or less is read as not entered and gives "n/a". "Cover Up"
            ' works the same way with EndElevations and InvU.
            Case "Cover Dn" : If GroundElevationDown(line) > 0 Then str = Format(GroundElevationDown(line) - InvD(line) - PRise(line), UnitFormat) Else str = "n/a"
            Case "Cover Up" : If EndElevations(line) > 0 Then str = Format(EndElevations(line) - InvU(line) - PRise(line), UnitFormat) Else str = "n/a"
            ' This column reads the DischargeCoeff array, which is the same array the depth
            ' columns below compare against.
            Case "Critical Depth" : str = Format(DischargeCoeff(line), UnitFormat)
            Case "Cross Slope, Sw"
                Select Case Inltype(line)
                    Case 0, 7, 8 : str = "...."
                    Case Else : str = Format(InSw(line), "0.0000")
                End Select
            Case "Cross Slope, Sx"
                Select Case Inltype(line)
                    Case 0, 7, 8 : str = "...."
                    Case Else : str = Format(InSx(line), "0.0000")
                End Select
            Case "Curb Length"
                Select Case Inltype(line)
                    Case 0, 2, 5, 6, 7, 8 : str = "...."
                    Case 1, 3, 4 : str = Format(InL(line), UnitFormat)
                End Select
            Case "Deflection Angle" : str = Format(Ang(line), UnitFormat)
            Case "Depth Dn" : str = Format(DepD(line), UnitFormat)
                ' The "**" flag is added when the depth and the DischargeCoeff value agree after
                ' Fix truncates both to three decimals. For example, 1.2349 and 1.2341 both become
                ' 1.234 and are flagged. The flag also needs current results and a positive depth.
                If Fix(DepD(line) * 1000) / 1000 = Fix(DischargeCoeff(line) * 1000) / 1000 And ResultsAreCurrent And DepD(line) > 0 Then str = str & "**"
            Case "Depth Up" : str = Format(DepU(line), UnitFormat)
                If Fix(DepU(line) * 1000) / 1000 = Fix(DischargeCoeff(line) * 1000) / 1000 And ResultsAreCurrent And DepU(line) > 0 Then str = str & "**"
            Case "Depth/Dia"
                ' The larger of the two end depths is divided by the rise, e.g. 1.2 / 2.0 gives
                ' 0.60. A zero rise shows "...." instead of dividing.
                If PRise(line) > 0 Then
                    If DepD(line) > DepU(line) Then
                        str = Format(DepD(line) / PRise(line), UnitFormat)
                    Else
                        str = Format(DepU(line) / PRise(line), UnitFormat)
                    End If
                Else
                    str = "...."
                End If
            Case "Downstream Line No.", "To Line"
                ' A downstream line number of 0 marks the outfall.
                If DnsLn(line) = 0 Then str = "Outfall" Else str = Format(DnsLn(line), "##0")
            Case "Drainage Area" : str = Format(Area(line), "0.000")
            Case "Easting, X" : str = Format(ReachEndXs(line), UnitFormat)
            ' Unlike "Capacity %", this column ignores the slope sign and appends "%". A zero or
            ' negative capacity gives "n/a".
            Case "Efficiency" : If QCap(line) > 0 Then str = Format(QCh(line) / QCap(line) * 100, "0") & "%" Else str = "n/a"
            Case "EGL Dn" : str = Format(EgD(line), UnitFormat)
            Case "EGL Up" : str = Format(EgU(line), UnitFormat)
            Case "EGL Jnct", "EGL Junction" : str = Format(EgJ(line), UnitFormat)
            Case "Energy Loss"
                ' The value is the energy-grade drop along the line, upstream minus downstream,
                ' held in a Single.
                Dim EL As Single = EgU(line) - EgD(line)
                str = Format(EL, "0.000")
            Case "Flow Rate" : str = Format(QCh(line), UnitFormat)
            ' Freeboard is the upstream rim elevation minus the junction HGL. It is shown only
            ' when a rim elevation exists and results are current.
            Case "Freeboard" : If EndElevations(line) > 0 And ResultsAreCurrent Then str = Format(EndElevations(line) - HgJ(line), UnitFormat) Else str = "...."
            Case "Friction Slope Ave" : str = Format((SeUp(line) + SeDn(line)) * 0.5, "0.000")
            Case "Friction Slope, Sf Dn" : str = Format(SeDn(line), "0.000")
            Case "Friction Slope, Sf Up" : str = Format(SeUp(line), "0.000")
            Case "Grate Area"
                Select Case Inltype(line)
                    Case 0, 1, 4, 6, 7, 8 : str = "...."
                    Case 2, 3, 5
                        If InlSag(line) = 0 Then
                            str = "...."
                        Else
                            str = Format(GArea(line), UnitFormat)
                        End If
                End Select
            Case "Grate Length"
                Select Case Inltype(line)
                    Case 0, 1, 4, 6, 7, 8 : str = "...."
                    Case 2, 3, 5 : str = Format(GtL(line), UnitFormat)
                End Select
            Case "Grate Width"
                Select Case Inltype(line)
                    Case 0, 1, 4, 6, 7, 8 : str = "...."
                    Case 2, 3, 5 : str = Format(GtW(line), UnitFormat)
                End Select
            Case "Ground/Rim Elev Dn" : str = Format(GroundElevationDown(line), UnitFormat)
            Case "Ground/Rim Elev Up" : str = Format(EndElevations(line), UnitFormat)
            Case "Gutter Depth"
                Select Case Inltype(line)
                    Case 0, 7, 8 : str = "...."
                    Case Else : str = Format(GutterDepth(line), UnitFormat)
                End Select
            Case "Gutter Slope"
                Select Case Inltype(line)
                    Case 0, 7, 8 : str = "...."
                    Case Else
                        If InlSag(line) = 1 Then str = "Sag" Else str = Format(InGs(line), "0.000")
                End Select
            Case "Gutter Spread"
                Select Case Inltype(line)
                    Case 0, 7, 8 : str = "...."
                    Case Else : str = Format(GutterSpread(line), UnitFormat)
                End Select
            Case "Gutter Width"
                Select Case Inltype(line)
                    Case 0, 4, 7, 8 : str = "...."
                    Case Else : str = Format(InGw(line), UnitFormat)
                End Select
            Case "HGL Dn" : str = Format(HgDn(line), UnitFormat)
            Case "HGL Up" : str = Format(HgUp(line), UnitFormat)
            Case "HGL Jnct"
                str = Format(HgJ(line), UnitFormat)
                ' When ICCheck is on, headwall junctions get "ic" or "oc" appended according to
                ' InlControl, e.g. "102.35ic".
                If ICCheck And Inltype(line) = 7 Then
                    If InlControl(line) Then
                        str = str & "ic"
                    Else
                        str = str & "oc"
                    End If
                End If
            Case "HGL Jump Up" : If Jump(line) = True Then str = Format(HgJ1(line), UnitFormat) Else str = "...."
            Case "HGL Jump Dn" : If Jump(line) = True Then str = Format(HgJ2(line), UnitFormat) Else str = "...."
            Case "Incr CxA" : str = Format(Area(line) * RC(line), "0.00")
            Case "Inlet Depth"
                Select Case Inltype(line)
                    Case 0, 7, 8 : str = "...."
                    Case Else : str = Format(InletDepth(line), UnitFormat)
                End Select
            Case "Incr Q" : str = Format(QIn(line), UnitFormat)
            Case "Inlet Efficiency"
                ' Headwalls (7) are not excluded here, unlike the Q columns further down.
                If Inltype(line) = 0 Or Inltype(line) = 8 Then
                    str = "...."
                Else
                    ' Efficiency is captured flow over total approach flow, meaning local inflow
                    ' plus carryover. For example, Qc 3, QIn 4 and QCo 1 give "60". A zero total
                    ' gives "0" rather than a division.
                    If QIn(line) + QCo(line) = 0 Then
                        str = "0"
                    Else
                        str = Format(Qc(line) / (QIn(line) + QCo(line)) * 100, "0")
                    End If
                End If
            Case "Inlet ID" : str = InLid(line)
            ' InLid is read at the downstream index before the outfall test, so index 0 is read
            ' for outfall lines and that value is then overwritten with "....".
            Case "Inlet ID DnStr" : str = InLid(DnsLn(line)) : If DnsLn(line) = 0 Then str = "...."
            Case "Inlet Location"
                Select Case InlSag(line)
                    Case 1 : str = "Sag"
                    Case Else : str = "On Grd"
                End Select
                ' The Sag/On Grd label is overridden for MH, None and channel lines.
                If Inltype(line) = 0 Or Inltype(line) = 8 Or LType(line) = 3 Then str = "...."
            Case "Inlet Lt"
                ' A value is shown only for on-grade curb inlets (type 1). Every other case,
                ' including depressed curb (4), shows "....".
                If InlSag(line) = 0 And Inltype(line) = 1 Then
                    str = Format(LsubT(line), UnitFormat)
                Else
                    str = "...."
                End If
            Case "Inlet Spread"
                Select Case Inltype(line)
                    Case 0, 7, 8 : str = "...."
                    Case Else : str = Format(InletSpread(line), UnitFormat)
                End Select
            Case "Inlet Time" : str = Format(InTm(line), "0.0")
            Case "Intensity System" : str = Format(LoopIndex(line), UnitFormat)
            Case "Intensity Inlet" : str = Format(Inleti(line), UnitFormat)
            Case "Invert Dn" : str = Format(InvD(line), UnitFormat)
            Case "Invert Up" : str = Format(InvU(line), UnitFormat)
            Case "Junction Type"
                Select Case Inltype(line)
                    Case 0 : str = "MH"
                    Case 1 : str = "Curb"
                    Case 2 : str = "Grate"
                    Case 3 : str = "Comb."
                    Case 4 : str = "Dp-Curb"
                    Case 5 : str = "Dp-Grate"
                    Case 6 : str = "Generic"
                    Case 7 : str = "Hdwall"
                    Case 8 : str = "None"
                End Select

            Case "Jump Loc"
                If Jump(line) = True Then
                    str = Format(JmpLoc(line), UnitFormat)
                Else
                    str = "...."
                End If
            Case "Jump Len" : If Jump(line) = True Then str = Format(JmpLen(line), UnitFormat) Else str = "...."
            Case "Known Q" : str = Format(DQ(line), UnitFormat)
            Case "Line ID" : str = LId(line)
            Case "Line ID Wide" : str = LId(line)
            Case "Line Length" : str = Format(ReachLengths(line), FormatL(ReachLengths(line)))
            Case "Line No." : str = Format(line, "##0")
            Case "Line Size"
                If LType(line) = 0 Then
                    ' Rise and span are scaled by InchesPerFt and rounded. If InchesPerFt is 12, a
                    ' circular rise of 1.5 prints "18". Non-circular lines print "rise x span"
                    ' plus a shape letter, and channels (3) get no letter.
                    str = Format(PRise(line) * InchesPerFt, "0")
                Else
                    str = Format(PRise(line) * InchesPerFt, "0") & " x " & Format(PSpan(line) * InchesPerFt, "0")
                    Select Case LType(line)
                        Case 1 : str = str & "r"
                        Case 2 : str = str & "e"
                        Case 4 : str = str & "a"
                    End Select
                End If
                ' Multiple barrels are appended, e.g. "24 x 36r(2b)" for two box barrels.
                If BaseNodeCount(line) > 1 Then str = str & "(" & Format(BaseNodeCount(line), "0") & "b)"
            ' The slope is stored as a ratio and shown as a percent, e.g. 0.0125 → "1.25".
            Case "Line Slope" : str = Format(SLInv(line) * 100, "0.00")
            Case "Line Type"
                Select Case LType(line)
                    Case 0 : str = "Cir"
                    Case 1 : str = "Box"
                    Case 2 : str = "Ell"
                    Case 3 : str = "Chnl"
                    Case 4 : str = "Arch"
                End Select
            Case "Local Depression"
                Select Case Inltype(line)
                    Case 0, 4, 5, 7, 8 : str = "...."
                    Case Else : str = Format(DepInl(line), InchmmFormat)
                End Select
            Case "Mannings n Gutter"
                Select Case Inltype(line)
                    Case 0, 7, 8 : str = "...."
                    Case Else
                        If InlSag(line) = 1 Then str = "...." Else str = Format(GutterNv(line), "0.000")
                End Select
            Case "Mannings n Pipe" : str = Format(ManningN(line), "0.000")
            Case "Minor Loss"
                If Inltype(line) = 8 Then
                    str = "...."
                Else
                    ' Minor loss is the difference between the EgJa and EgU arrays. It is
                    ' suppressed only for junction type 8.
                    str = Format(EgJa(line) - EgU(line), UnitFormat)
                End If
            Case "Northing, Y", "Y" : str = Format(Ycrd(line), UnitFormat)
            Case "Normal Depth" : str = Format(NDepth(line), UnitFormat)
            Case "Pipe Travel Time" : str = Format(PipTm(line), "0.00")
            ' The four Q columns share one gate: MH (0) and None (8) junctions show "....". "Q
            ' Total" is local inflow plus carryover.
            Case "Q Bypass" : If Inltype(line) = 0 Or Inltype(line) = 8 Then str = "...." Else str = Format(Qby(line), UnitFormat)
            Case "Q Captured" : If Inltype(line) = 0 Or Inltype(line) = 8 Then str = "...." Else str = Format(Qc(line), UnitFormat)
            Case "Q Carryover" : If Inltype(line) = 0 Or Inltype(line) = 8 Then str = "...." Else str = Format(QCo(line), UnitFormat)
            Case "Q Total" : If Inltype(line) = 0 Or Inltype(line) = 8 Then str = "...." Else str = Format(QIn(line) + QCo(line), UnitFormat)
            ' The riprap columns apply only to outfall lines (DnsLn 0) with OutFallType 4.
            ' Otherwise they return an empty string instead of "....".
            Case "Riprap FHWA Class" : If DnsLn(line) = 0 And OutFallType(line) = 4 Then str = ScourApronClass(line).ToString Else str = ""
            Case "Riprap D50 Rock Size" : If DnsLn(line) = 0 And OutFallType(line) = 4 Then str = Format(ScourApronD50(line), "0") Else str = ""
            Case "Riprap Apron Depth" : If DnsLn(line) = 0 And OutFallType(line) = 4 Then str = Format(ScourApronD(line), "0") Else str = ""
            Case "Riprap Apron Length" : If DnsLn(line) = 0 And OutFallType(line) = 4 Then str = Format(ScourApronL(line), UnitFormat) Else str = ""
            Case "Riprap Velocity" : If DnsLn(line) = 0 And OutFallType(line) = 4 Then str = Format(ScourApronVel(line), UnitFormat) Else str = ""
            Case "Rise" : str = Format(PRise(line) * InchesPerFt, "0")
            Case "Runoff Coeff.(C)" : str = Format(RC(line), "0.00")
            Case "Span" : str = Format(PSpan(line) * InchesPerFt, "0")
            Case "Tc System", "Tc" : str = Format(TcTable(line), "0.0")
            Case "Throat Ht"
                Select Case Inltype(line)
                    Case 0, 2, 5, 6, 7, 8 : str = "...."
                    Case 1, 3, 4 : str = Format(InTh(line), InchmmFormat)
                End Select
            Case "Total Area" : str = Format(SumA(line), "0.000")
            Case "Total CxA" : str = Format(SumCA(line), UnitFormat)
            ' Total runoff multiplies RationalK by the LoopIndex value, which is the same array
            ' shown as "Intensity System", and by the accumulated CxA. For example, with K 1,
            ' intensity 4 and SumCA 2.5 the result is 10.
            Case "Total Runoff" : str = Format(RationalK * LoopIndex(line) * SumCA(line), UnitFormat)
            Case "Velocity Ave" : str = Format((VUp(line) + VDn(line)) * 0.5, UnitFormat)
            Case "Velocity Dn" : str = Format(VDn(line), UnitFormat)
            Case "Velocity Factor"
                If QCap(line) > 0 Then
                    ' fA is the full cross-section area by shape, multiplied by the barrel count.
                    ' Circular uses π/4·rise², box uses rise·span, elliptical uses π/4·rise·span,
                    ' and arch uses half of that. Channel area comes from ChArea and is not
                    ' multiplied by barrels. fR is then the full-flow velocity QCap/fA, and the
                    ' factor is average velocity over fR. For example, one circular barrel with
                    ' rise 2 has fA ≈ 3.1416, QCap 10 gives fR ≈ 3.18, and an average V of 2.5
                    ' gives ≈ 0.79.
                    Dim fA As Single = 0, fR As Single = 0, V As Single = 0
                    Select Case LType(line)
                        Case 0 : fA = PI / 4 * PRise(line) ^ 2 * BaseNodeCount(line)
                        Case 1 : fA = PRise(line) * PSpan(line) * BaseNodeCount(line)
                        Case 2 : fA = PI / 4 * PRise(line) * PSpan(line) * BaseNodeCount(line)
                        Case 3 : fA = ChArea(PRise(line), line)
                        Case 4 : fA = PI / 4 * PRise(line) * PSpan(line) * BaseNodeCount(line) * 0.5
                    End Select
                    ' An LType outside 0–4 leaves fA at 0, so the cell shows "n/a" instead of
                    ' dividing.
                    If fA > 0 Then
                        fR = QCap(line) / fA
                        V = (VDn(line) + VUp(line)) * 0.5
                        str = Format(V / fR, UnitFormat)
                    Else
                        str = "n/a"
                    End If
                Else
                    str = "n/a"
                End If
            Case "Velocity Full"
                ' This uses the same area rules as "Velocity Factor" but reports QCap/fA directly.
                ' One circular barrel with rise 2 and QCap 10 gives about 3.18.
                If QCap(line) > 0 Then
                    Dim fA As Single = 0, fR As Single = 0, V As Single = 0
                    Select Case LType(line)
                        Case 0 : fA = PI / 4 * PRise(line) ^ 2 * BaseNodeCount(line)
                        Case 1 : fA = PRise(line) * PSpan(line) * BaseNodeCount(line)
                        Case 2 : fA = PI / 4 * PRise(line) * PSpan(line) * BaseNodeCount(line)
                        Case 3 : fA = ChArea(PRise(line), line)
                        Case 4 : fA = PI / 4 * PRise(line) * PSpan(line) * BaseNodeCount(line) * 0.5
                    End Select
                    If fA > 0 Then
                        V = QCap(line) / fA
                        str = Format(V, UnitFormat)
                    Else
                        str = "n/a"
                    End If
                Else
                    str = "n/a"
                End If
            Case "Velocity Head Dn" : str = Format(HvDn(line), UnitFormat)
            Case "Velocity Head Up" : str = Format(HvUp(line), UnitFormat)
            Case "Vel Head Jump Up" : str = Format(HvJ1(line), UnitFormat)
            Case "Vel Head Jump Dn" : str = Format(HvJ2(line), UnitFormat)
            Case "Velocity Normal" : str = Format(NDepthVel(line), UnitFormat)
            Case "Velocity Up" : str = Format(VUp(line), UnitFormat)
            Case "Weir Depth"
                ' Weir columns apply only to headwalls (7) with WeirOvertop set to 1. Depth and
                ' flow also need a positive weir length. Depth reuses GutterDepth scaled by
                ' InchesPerFt, and flow reuses the Qby array.
                If Inltype(line) = 7 And WeirOvertop(line) = 1 And WeirLen(line) > 0 Then str = Format(GutterDepth(line) * InchesPerFt, InchmmFormat) Else str = "...."
            Case "Weir Elev" : If Inltype(line) = 7 And WeirOvertop(line) = 1 Then str = Format(WeirElev(line), UnitFormat) Else str = "...."
            Case "Weir Flow"
                If Inltype(line) = 7 And WeirOvertop(line) = 1 And WeirLen(line) > 0 Then str = Format(Qby(line), UnitFormat) Else str = "...."
            Case "Weir Length" : If Inltype(line) = 7 And WeirOvertop(line) = 1 Then str = Format(WeirLen(line), UnitFormat) Else str = "...."
            ' "X" and "Easting, X" read the same ReachEndXs array.
            Case "X" : str = Format(ReachEndXs(line), UnitFormat)
            ' This Case Else is what an unrecognised or misspelled heading shows.
            Case Else : str = "...."
        End Select

        ' The result is str, which is "...." from the outer Case Else, or "" when a nested Select
        ' matched no code.
        Return str
    End Function

#End Region


End Module
