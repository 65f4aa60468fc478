' Fills column 0 of ResultsInputGrid with a summary of the currently selected line, indexed by
' LineNo into the shared per-line arrays. It first sets which grid group rows are collapsed from
' the inlet type, then writes the column header and the row labels that depend on the section
' type. After that it takes one of two branches. When no line is selected or results are stale, it
' shows only values derived from the inputs (size, slope, capacity and cover) and blanks the
' computed results. Otherwise it shows the stored hydraulic results (flows, velocity, HGL and
' inlet spread). In both branches, values that fall outside the design limits get a LightYellow
' row background, and every row whose colour can change is reset to White first, so nothing from
' the previously shown line carries over.
Imports C1.WPF.FlexGrid
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports C1.WPF.C1Chart

Partial Public Class MainWindow
    Inherits System.Windows.Window

    'FLEXGRID RELATED CODE CONTINUED  ****************************************************************************************

    Public Sub UpdateResultsInputGrid()

        'UPADTE GROUPROW IN THIS LOCATION
        Select Case Inltype(LineNo)
            ' Only the group row whose Index is 19 (the Inlet group, judging by the later "Inlet"
            ' label at row 19) is collapsed, and the loop stops at the first match. Other group
            ' rows keep whatever state an earlier call left them in.
            Case 0, 8 'OFF Line Storage, None Selected
                For Each g As GroupRow In ResultsInputGrid.Rows.OfType(Of GroupRow)
                    If g.Index = 19 Then
                        g.IsCollapsed = True
                        Exit For
                    End If
                Next

            ' Real inlet types expand every group row, which also undoes any earlier collapse of
            ' the Inlet group.
            Case 1, 2, 3, 4, 5, 6 'INLET OPTIONS
                For Each g As GroupRow In ResultsInputGrid.Rows.OfType(Of GroupRow)
                    g.IsCollapsed = False
                Next

            ' A headwall shows the Inlet group only when weir overtopping is on and the weir has a
            ' positive length, because only then do rows 20 and 21 hold overtopping results
            ' instead of "n/a".
            Case 7 'HEADWALL
                If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                    For Each g As GroupRow In ResultsInputGrid.Rows.OfType(Of GroupRow)
                        If g.Index = 19 Then
                            g.IsCollapsed = False 'Inlet
                            Exit For
                        End If
                    Next
                Else
                    For Each g As GroupRow In ResultsInputGrid.Rows.OfType(Of GroupRow)
                        If g.Index = 19 Then
                            g.IsCollapsed = True 'Inlet
                            Exit For
                        End If
                    Next
                End If


            ' Any other inlet code leaves the collapse state unchanged.
            Case Else
        End Select

        Dim sText As String = "None Selected"
        If LineNo > 0 Then
            If IsDiversion(LineNo) Then
                sText = LineNo.ToString & "-Split"
            Else
                sText = LineNo.ToString()
            End If
        End If
        ResultsInputGrid.ColumnHeaders(0, 0) = sText


        ' The labels for rows 6 to 8 are rewritten on every call, before either branch runs, so
        ' switching between a channel and a pipe relabels them. Channel sizes are in feet and pipe
        ' sizes are in inches.
        If LType(LineNo) = 3 Then
            ResultsInputGrid(6, 0) = "Channel"
            ResultsInputGrid.RowHeaders(7, 0) = "Size, btm x top (" & UnitFeet & ") "
            ResultsInputGrid.RowHeaders(8, 0) = "Channel Slope (%) "
        Else
            ResultsInputGrid(6, 0) = "Conduit"
            ResultsInputGrid.RowHeaders(7, 0) = "Pipe Size (" & UnitIn & ") "
            ResultsInputGrid.RowHeaders(8, 0) = "Pipe Slope (%) "
        End If

        ' This is the input-only branch: no line is selected or the stored results are stale, so
        ' computed result rows are blanked rather than showing old numbers.
        If LineNo = 0 Or ResultsAreCurrent = False Then
            ResultsInputGrid(0, 0) = LId(LineNo)
            ResultsInputGrid(2, 0) = ""
            ResultsInputGrid(3, 0) = ""
            ResultsInputGrid(4, 0) = ""
            ResultsInputGrid(5, 0) = ""
            ' The flow and capacity highlights only have meaning against current results, so they
            ' are cleared here.
            ResultsInputGrid.Rows(5).Background = Brushes.White
            ResultsInputGrid.Rows(9).Background = Brushes.White

            'LATERAL SIZE 
            If LType(LineNo) = 3 And SelSet(2) = 0 Then 'CONVERT chan dims to feet not inches
                'show channel dims
                ResultsInputGrid(7, 0) = Format(PSpan(LineNo), UnitFormat) & " x " & Format(PSpan(LineNo) + InSx(LineNo) * PRise(LineNo) * 2, UnitFormat)
                'SIZE
                'SLOPE
                ResultsInputGrid(8, 0) = Format(SLInv(LineNo) * 100, "0.000")
                'CAPACITY
                If SLInv(LineNo) > 0 And PRise(LineNo) > 0 And (PSpan(LineNo) > 0 Or InSx(LineNo) > 0) = True Then
                    ' CapacityCalc runs before QCap is read, and only with positive slope and
                    ' depth and a nonzero bottom or side slope; otherwise row 9 is blanked.
                    CapacityCalc(LineNo)
                    ' For a channel, row 7 shows bottom width x top width, where top = span + 2 ×
                    ' side slope × depth. For example, span 4, InSx 2 and rise 1.5 give "4 x 10".
                    ResultsInputGrid(9, 0) = Format(QCap(LineNo), UnitFormat)
                Else
                    ResultsInputGrid(9, 0) = ""
                End If
            Else
                'show circ pipe info
                'SIZE
                If PRise(LineNo) > 0 And PSpan(LineNo) > 0 And SLInv(LineNo) > 0 And SelSet(2) = 0 And LType(LineNo) <> 3 Then
                    ' This branch requires a positive rise, span and slope, SelSet(2) = 0 and a
                    ' non-channel section; otherwise rows 7 to 9 are blanked. A circular section
                    ' shows one diameter, so if InchesPerFt is 12, a rise of 1.5 shows "18".
                    If LType(LineNo) = 0 Then
                        ResultsInputGrid(7, 0) = Format(PRise(LineNo) * InchesPerFt, "0")
                    Else
                        ' Other shapes show rise x span in inches, with a suffix only for codes 1,
                        ' 2 and 4. A span of 3 and a rise of 2 for code 1 give "24 x 36 rect".
                        ResultsInputGrid(7, 0) = Format(PRise(LineNo) * InchesPerFt, "0") & " x " & Format(PSpan(LineNo) * InchesPerFt, "0")
                        Select Case LType(LineNo)
                            Case 1 'rect
                                ResultsInputGrid(7, 0) &= " rect"
                            Case 2 'ell
                                ResultsInputGrid(7, 0) &= " ell"
                            Case 4 'arch
                                ResultsInputGrid(7, 0) &= " arch"
                        End Select
                    End If

                    ' When BaseNodeCount is greater than 1, the count is appended, so 3 gives "
                    ' (3b)".
                    If BaseNodeCount(LineNo) > 1 Then
                        ResultsInputGrid(7, 0) &= " (" & Format(BaseNodeCount(LineNo), "0") & "b)"
                    End If

                    'SLOPE, COLOR BASED ON MIN/MAX SLOPE
                    ResultsInputGrid(8, 0) = Format(SLInv(LineNo) * 100, "0.000")
                    ' The 0.01 tolerance is in percent. With MinSlope 0.5, a slope of 0.495%
                    ' (SLInv 0.00495) is not flagged because it is at least 0.49, while 0.48% is
                    ' flagged.
                    If SLInv(LineNo) * 100 < (MinSlope - 0.01) Or SLInv(LineNo) * 100 > (MaxSlope + 0.01) Then
                        ResultsInputGrid.Rows(8).Background = Brushes.LightYellow
                    Else
                        ResultsInputGrid.Rows(8).Background = Brushes.White
                    End If

                    'CAPACITY
                    CapacityCalc(LineNo)
                    ResultsInputGrid(9, 0) = Format(QCap(LineNo), UnitFormat)
                Else
                    ResultsInputGrid(7, 0) = ""
                    ResultsInputGrid(8, 0) = ""
                    ResultsInputGrid(9, 0) = ""
                End If
            End If

            ' Velocity comes only from results, so it is blanked and un-highlighted in this
            ' branch.
            ResultsInputGrid(10, 0) = "" 'VELOCITY
            ResultsInputGrid.Rows(10).Background = Brushes.White

            'lateral cover shows cover up and cover dn
            ResultsInputGrid.Rows(11).Visible = True
            ' Both cover rows are made visible first and hidden again below for channels, so a
            ' line shown after a channel gets them back.
            ResultsInputGrid.Rows(12).Visible = True
            If LType(LineNo) = 3 Then
                ResultsInputGrid(11, 0) = "n/a"
                ResultsInputGrid(12, 0) = "n/a"
                ResultsInputGrid.Rows(11).Background = Brushes.White
                ResultsInputGrid.Rows(12).Background = Brushes.White

                'ACTUALLY HIDE THESE
                ResultsInputGrid.Rows(11).Visible = False
                ResultsInputGrid.Rows(12).Visible = False
            Else
                ' Cover = ground − invert − rise, which is the depth to the pipe crown. Ground
                ' 100, invert 95 and rise 1.5 give 3.5. The downstream end uses
                ' GroundElevationDown, and the upstream end uses EndElevations.
                Dim ZDn As Single = GroundElevationDown(LineNo) - InvD(LineNo) - PRise(LineNo)
                Dim ZUp As Single = EndElevations(LineNo) - InvU(LineNo) - PRise(LineNo)
                ResultsInputGrid(11, 0) = Format(ZDn, UnitFormat)
                If ZDn < MCV Then
                    ' Low downstream cover is left unhighlighted when MCVZeroOut is set and DnsLn
                    ' for this line is 0. The upstream check below has no such exemption.
                    If MCVZeroOut And DnsLn(LineNo) = 0 Then
                        ResultsInputGrid.Rows(11).Background = Brushes.White
                    Else
                        ResultsInputGrid.Rows(11).Background = Brushes.LightYellow
                    End If
                Else
                    ResultsInputGrid.Rows(11).Background = Brushes.White
                End If
                ResultsInputGrid(12, 0) = Format(ZUp, UnitFormat)
                If ZUp < MCV Then
                    ResultsInputGrid.Rows(12).Background = Brushes.LightYellow
                Else
                    ResultsInputGrid.Rows(12).Background = Brushes.White
                End If
                ' A zero elevation is treated as absent. Only the cell text is replaced; the
                ' background set above from the computed cover stays as it was.
                If GroundElevationDown(LineNo) = 0 Then
                    ResultsInputGrid(11, 0) = "Missing data"
                End If

                If EndElevations(LineNo) = 0 Then
                    ResultsInputGrid(12, 0) = "Missing data"
                End If
            End If

            ' The HGL rows 14 to 18 depend on results, so they are blanked here.
            ResultsInputGrid(14, 0) = ""
            ResultsInputGrid(15, 0) = ""
            ResultsInputGrid(16, 0) = ""
            ResultsInputGrid(17, 0) = ""
            ResultsInputGrid(18, 0) = ""

            'inlet section
            ResultsInputGrid(19, 0) = "Inlet"

            ' Row 20 and 21 headers and colours are reset on each call, because the headwall case
            ' relabels them to overtopping Q and depth.
            ResultsInputGrid.RowHeaders(20, 0) = "Gutter Spread (" & UnitFeet & ") "
            ResultsInputGrid.RowHeaders(21, 0) = "Inlet Spread (" & UnitFeet & ") "
            ResultsInputGrid.Rows(20).Background = Brushes.White
            ResultsInputGrid.Rows(21).Background = Brushes.White

            ' Without results, inlet types 1 to 6 get empty cells, and types 0 and 8 get "n/a".
            Select Case Inltype(LineNo)
                Case 0, 8 'OFF Line Storage, None Selected
                    ResultsInputGrid(20, 0) = "n/a"
                    ResultsInputGrid(21, 0) = "n/a"

                Case 1, 2, 3, 4, 5, 6 'INLET OPTIONS

                    ResultsInputGrid(20, 0) = ""
                    ResultsInputGrid(21, 0) = ""

                ' This case applies the same weir test as the collapse logic above, so the labels
                ' match whether the Inlet group is expanded.
                Case 7 'HEADWALL
                    If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                        ResultsInputGrid(19, 0) = "Headwall w/ Weir"
                        ResultsInputGrid.RowHeaders(20, 0) = "Overtopping Q (" & UnitQ & ") "
                        ResultsInputGrid.RowHeaders(21, 0) = "Overtopping Depth (" & UnitFeet & ") "
                        ResultsInputGrid(20, 0) = "" 'overTopQ formatted and set below under inlet calcs
                        ResultsInputGrid(21, 0) = "" 'GutterDepth formatted and set below under inlet calcs
                    Else
                        ResultsInputGrid(20, 0) = "n/a"
                        ResultsInputGrid(21, 0) = "n/a"
                    End If

                Case Else

            End Select


        Else
            ' This is the current-results branch: every value is read from the stored result
            ' arrays without recomputation, including QCap.
            ResultsInputGrid(0, 0) = LId(LineNo)
            ResultsInputGrid(2, 0) = Format(TcTable(LineNo), "0.0")
            ' The rational-method flow is RationalK × intensity(return-period index, Tc) × SumCA.
            ' For example, K 1, intensity 4 and SumCA 2.5 give 10.
            ResultsInputGrid(3, 0) = Format(RationalK * Intensity(GetReturnPeriodIndex(RtnP), TcTable(LineNo)) * SumCA(LineNo), UnitFormat)
            ResultsInputGrid(4, 0) = Format(DQ(LineNo), UnitFormat)
            ' With weir overtopping and a positive bypass, row 5 shows total = channel + bypass,
            ' for example "12 = 10 + 2". Otherwise it shows the channel flow alone.
            If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 And Qby(LineNo) > 0 Then

                ResultsInputGrid(5, 0) = Format(QCh(LineNo) + Qby(LineNo), UnitFormat) & " = " & Format(QCh(LineNo), UnitFormat) & " + " & Format(Qby(LineNo), UnitFormat)
            Else
                ResultsInputGrid(5, 0) = Format(QCh(LineNo), UnitFormat)
            End If

            ' Capacity is flagged only when the channel flow exceeds it. Equal values stay white.
            If QCh(LineNo) <= QCap(LineNo) Then
                ResultsInputGrid.Rows(9).Background = Brushes.White
            Else
                ResultsInputGrid.Rows(9).Background = Brushes.LightYellow
            End If


            'SIZE
            If LType(LineNo) = 0 Then

                ' Unlike the input-only branch, sizes here are written without checking for
                ' positive dimensions or SelSet(2).
                ResultsInputGrid(7, 0) = Format(PRise(LineNo) * InchesPerFt, "0")
            ElseIf LType(LineNo) = 3 Then 'CONVERT chan dims to actual feet + user selected units
                'show channel dims
                ResultsInputGrid(7, 0) = Format(PSpan(LineNo), UnitFormat) & " x " & Format(PSpan(LineNo) + InSx(LineNo) * PRise(LineNo) * 2, UnitFormat)
            Else
                ResultsInputGrid(7, 0) = Format(PRise(LineNo) * InchesPerFt, "0") & " x " & Format(PSpan(LineNo) * InchesPerFt, "0")
                Select Case LType(LineNo)
                    Case 1 'rect
                        ResultsInputGrid(7, 0) &= " rect"
                    Case 2 'ell
                        ResultsInputGrid(7, 0) &= " ell"
                    Case 4 'arch
                        ResultsInputGrid(7, 0) &= " arch"
                End Select
            End If

            ' This uses the same barrel-count suffix as the input-only branch, applied after the
            ' shape suffix.
            If BaseNodeCount(LineNo) > 1 Then
                ResultsInputGrid(7, 0) &= " (" & Format(BaseNodeCount(LineNo), "0") & "b)"

            End If

            ResultsInputGrid(8, 0) = Format(SLInv(LineNo) * 100, "0.000")

            ' Channels are excluded from slope highlighting here. In the input-only branch they
            ' never reach the slope check.
            If (SLInv(LineNo) * 100 < MinSlope - 0.01 Or SLInv(LineNo) * 100 > MaxSlope + 0.01) And LType(LineNo) <> 3 Then 'don't highlight chan slope
                ResultsInputGrid.Rows(8).Background = Brushes.LightYellow
            Else
                ResultsInputGrid.Rows(8).Background = Brushes.White
            End If


            ' QCap is shown as stored. CapacityCalc is not called in this branch.
            ResultsInputGrid(9, 0) = Format(QCap(LineNo), UnitFormat)

            'show VAvg now
            ResultsInputGrid(10, 0) = Format((VUp(LineNo) + VDn(LineNo)) * 0.5, UnitFormat)
            ' The average velocity is the mean of the two ends. VUp 3 and VDn 5 give 4, which is
            ' flagged if it is below VD or above VDMax, but never for channels.
            If ((VUp(LineNo) + VDn(LineNo)) * 0.5 < VD) And (LType(LineNo) <> 3) Then
                ResultsInputGrid.Rows(10).Background = Brushes.LightYellow
            ElseIf ((VUp(LineNo) + VDn(LineNo)) * 0.5 > VDMax) And (LType(LineNo) <> 3) Then
                ResultsInputGrid.Rows(10).Background = Brushes.LightYellow
            Else
                ResultsInputGrid.Rows(10).Background = Brushes.White
            End If


            ' This repeats the cover logic of the input-only branch, including the visibility
            ' reset and the hiding of rows for channels.
            ResultsInputGrid.Rows(11).Visible = True
            ResultsInputGrid.Rows(12).Visible = True

            If LType(LineNo) = 3 Then
                ResultsInputGrid(11, 0) = "n/a"
                ResultsInputGrid(12, 0) = "n/a"
                ResultsInputGrid.Rows(11).Background = Brushes.White
                ResultsInputGrid.Rows(12).Background = Brushes.White

                'ACTUALLY HIDE THESE
                ResultsInputGrid.Rows(11).Visible = False
                ResultsInputGrid.Rows(12).Visible = False
            Else
                Dim ZDn As Single = GroundElevationDown(LineNo) - InvD(LineNo) - PRise(LineNo)
                Dim ZUp As Single = EndElevations(LineNo) - InvU(LineNo) - PRise(LineNo)
                ResultsInputGrid(11, 0) = Format(ZDn, UnitFormat)
                If ZDn < MCV Then
                    If MCVZeroOut And DnsLn(LineNo) = 0 Then
                        ResultsInputGrid.Rows(11).Background = Brushes.White
                    Else
                        ResultsInputGrid.Rows(11).Background = Brushes.LightYellow
                    End If
                Else
                    ResultsInputGrid.Rows(11).Background = Brushes.White
                End If
                ResultsInputGrid(12, 0) = Format(ZUp, UnitFormat)
                If ZUp < MCV Then
                    ResultsInputGrid.Rows(12).Background = Brushes.LightYellow
                Else
                    ResultsInputGrid.Rows(12).Background = Brushes.White
                End If
                If GroundElevationDown(LineNo) = 0 Then
                    ResultsInputGrid(11, 0) = "Missing data"
                End If

                If EndElevations(LineNo) = 0 Then
                    ResultsInputGrid(12, 0) = "Missing data"
                End If
            End If

            ' Rows 14 to 16 show HgDn, HgUp and HgJa in that order.
            ResultsInputGrid(14, 0) = Format(HgDn(LineNo), UnitFormat)
            ResultsInputGrid(15, 0) = Format(HgUp(LineNo), UnitFormat)
            ' For a headwall with ICCheck on, the HGL gets " ic" or " oc" depending on InlControl.
            ' Other cases show the bare number.
            If ICCheck And Inltype(LineNo) = 7 Then 'hw
                If InlControl(LineNo) Then
                    ResultsInputGrid(16, 0) = Format(HgJa(LineNo), UnitFormat) & " ic"
                Else
                    ResultsInputGrid(16, 0) = Format(HgJa(LineNo), UnitFormat) & " oc"
                End If

            Else
                ResultsInputGrid(16, 0) = Format(HgJa(LineNo), UnitFormat)
            End If

            ' A zero EndElevations value means row 18 cannot be derived. Otherwise row 18 = end
            ' elevation − HgJ, so 105 and 102.3 give 2.7.
            If EndElevations(LineNo) = 0 Then 'this is Laterals DOWNSTREAM HGL
                ResultsInputGrid(17, 0) = "Missing data"
                ResultsInputGrid(18, 0) = "n/a"
            Else
                ResultsInputGrid(17, 0) = Format(EndElevations(LineNo), UnitFormat)
                ResultsInputGrid(18, 0) = Format(EndElevations(LineNo) - HgJ(LineNo), UnitFormat)
            End If

            'inlet section
            ResultsInputGrid(19, 0) = "Inlet"

            ResultsInputGrid.RowHeaders(20, 0) = "Gutter Spread (" & UnitFeet & ") "
            ResultsInputGrid.RowHeaders(21, 0) = "Inlet Spread (" & UnitFeet & ") "
            ' The spread highlights are cleared before the switch, so only types 1 to 3 can turn
            ' them yellow.
            ResultsInputGrid.Rows(20).Background = Brushes.White
            ResultsInputGrid.Rows(21).Background = Brushes.White
            Select Case Inltype(LineNo)
                Case 0, 8 'OFF Line Storage, None Selected
                    ResultsInputGrid(20, 0) = "n/a"
                    ResultsInputGrid(21, 0) = "n/a"

                ' Each spread is compared with MaxSpread on its own, so one row can be yellow
                ' while the other stays white.
                Case 1, 2, 3 'INLET OPTIONS wit ponded depth and spread
                    If GutterSpread(LineNo) > MaxSpread Then
                        ResultsInputGrid.Rows(20).Background = Brushes.LightYellow
                    End If

                    If InletSpread(LineNo) > MaxSpread Then
                        ResultsInputGrid.Rows(21).Background = Brushes.LightYellow
                    End If
                    ResultsInputGrid(20, 0) = Format(GutterSpread(LineNo), UnitFormat)
                    ResultsInputGrid(21, 0) = Format(InletSpread(LineNo), UnitFormat)

                ' Types 4 to 6 show both spreads without any MaxSpread highlight.
                Case 4, 5, 6 'INLET OPTIONS wit ponded depth and spread
                    ResultsInputGrid(20, 0) = Format(GutterSpread(LineNo), UnitFormat)
                    ResultsInputGrid(21, 0) = Format(InletSpread(LineNo), UnitFormat)

                ' A headwall with an active weir shows the bypass flow Qby and GutterDepth under
                ' the overtopping labels. Without an active weir, both rows read "n/a".
                Case 7 'HEADWALL
                    If WeirOvertop(LineNo) = 1 And WeirLen(LineNo) > 0 Then
                        ResultsInputGrid(19, 0) = "Headwall w/ Weir"
                        ResultsInputGrid.RowHeaders(20, 0) = "Overtopping Q (" & UnitQ & ") "
                        ResultsInputGrid.RowHeaders(21, 0) = "Overtopping Depth (" & UnitFeet & ") "
                        ResultsInputGrid(20, 0) = Format(Qby(LineNo), UnitFormat)
                        ResultsInputGrid(21, 0) = Format(GutterDepth(LineNo), UnitFormat)
                    Else
                        ResultsInputGrid(20, 0) = "n/a"
                        ResultsInputGrid(21, 0) = "n/a"
                    End If
            End Select
        End If
    End Sub


End Class
