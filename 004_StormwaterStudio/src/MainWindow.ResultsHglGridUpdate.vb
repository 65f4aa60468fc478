Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Results"

    Sub UpdateResultsHGLGrid()                                                      'Update results worksheet HGL model
        SetupResultsGridHGL()                                                       'Set up the worksheet for Results

        ' Notes are only ever set inside the loop, never cleared, so the legend lists a condition
        ' if any reported row has it.
        Notes = ""                                                                  'Blank out notes
        Notes2 = ""                                                                 'Blank out notes
        Notes3 = ""                                                                 'Blank out notes
        Notes4 = ""                                                                 'Blank out notes
        Notes5 = ""                                                                 'Blank out notes
        Notes6 = ""                                                                 'Blank out notes
        Notes7 = ""                                                                 'Blank out notes
        Notes8 = ""                                                                 'Blank out notes

        Dim Wr As Integer = 1                                                       'Output row counter

        ' RepStep must be nonzero, because a Step of 0 never ends the loop. With a positive step
        ' and RepFirst above RepLast, no rows are written.
        For CursorX = RepFirst To RepLast Step RepStep                              'Step through circuits to be reported

            ' Wr starts at 1 and is raised before writing, so the first data row is row 2.
            Wr = Wr + 1                                                             'Increment output row counter

            If IsDiversion(CursorX) And DivExist Then                               'Flag the diversion lines with 'd' in the line number cell
                ResultsGrid(Wr, 0) = CursorX.ToString & "d"                         '  Indicates that the line diverts away from a trunk 
                ' Each diversion overwrites Notes7, so it names only the last diversion's mate
                ' line in the range.
                Notes7 = "d - Diverts to Line " + DivMateLine(CursorX).ToString
            Else
                ResultsGrid(Wr, 0) = CursorX.ToString
            End If

            If LType(CursorX) = 0 Then                                              'rise and span for Circular pipe (LTYPE(X)=0)
                ' Rise is scaled by InchesPerFt and shown with no decimals. With InchesPerFt of
                ' 12, a rise of 1.5 shows as 18.
                ResultsGrid(Wr, 1) = Format((PRise(CursorX) * InchesPerFt), "0")    'Span x Rise for all other shapes is displayed here
            ElseIf LType(CursorX) = 3 Then                                          '  or Diameter for Circular (LTYPE(X)=0)
                If GoMetric Then
                    ' Top width is bottom plus twice side slope times depth. For example, span 4,
                    ' InSx 2, rise 3 gives 4 + 2*3*2 = 16, shown as "4.0 x 16.0" with the channel
                    ' glyph.
                    ResultsGrid(Wr, 1) = Format(PSpan(CursorX), "0.0##") + " x " + Format(PSpan(CursorX) + InSx(CursorX) * PRise(CursorX) * 2, "0.0##") + Chr(134)      'Channels are specified for
                    Notes3 = Chr(134) & " Open Channel Size (btm x top) in (" & UnitFeet & ")."
                Else
                    ResultsGrid(Wr, 1) = Format(PSpan(CursorX), "0.0#") + " x " + Format(PSpan(CursorX) + InSx(CursorX) * PRise(CursorX) * 2, "0.0#") + Chr(134)
                    Notes3 = Chr(134) & " Open Channel Size (btm x top) in (" & UnitFeet & ")."
                End If
            Else
                ' Shape codes 1, 2 and 4 add a suffix. Any other non-circular, non-channel code
                ' shows Rise x Span with no suffix.
                ResultsGrid(Wr, 1) = Format((PRise(CursorX) * InchesPerFt), "0") + " x " + Format((PSpan(CursorX) * InchesPerFt), "0") 'Tables are displayed as Rise x Span, and denote shape by a trailing r, e, or a.
                Select Case LType(CursorX)
                    Case 1
                        ResultsGrid(Wr, 1) = ResultsGrid(Wr, 1) & "r"
                    Case 2
                        ResultsGrid(Wr, 1) = ResultsGrid(Wr, 1) & "e"
                    Case 4
                        ResultsGrid(Wr, 1) = ResultsGrid(Wr, 1) & "a"
                End Select
            End If

            ' Only counts above one are shown. For example, 3 barrels adds " (3b)".
            If BaseNodeCount(CursorX) > 1 Then ResultsGrid(Wr, 1) = ResultsGrid(Wr, 1) & " (" & Format(BaseNodeCount(CursorX), "0") + "b)"

            ResultsGrid(Wr, 2) = Format(QCh(CursorX), UnitFormat)                   'Flow and Invert down
            ResultsGrid(Wr, 3) = Format(InvD(CursorX), UnitFormat)

            ' Fix truncates toward zero to three decimals before the exact equality tests below,
            ' so tiny float differences still match. For example, 1.23481 and 1.23419 both become
            ' 1.234.
            Dim Dpt As Single = Fix(DepD(CursorX) * 1000) / 1000
            Dim Ndp As Single = Fix(NDepth(CursorX) * 1000) / 1000
            Dim Crd As Single = Fix(DischargeCoeff(CursorX) * 1000) / 1000
            ' Order matters. Critical is tested first, so a depth equal to both critical and
            ' normal gets the critical glyph. "Is < Crd" is reached only when the depth equals
            ' neither.
            Select Case Dpt
                Case Crd
                    Asterisk = Chr(185)
                    Notes = Chr(185) & " Critical depth."
                Case Ndp
                    Asterisk = Chr(179)
                    Notes4 = Chr(179) & " Normal depth."
                Case Is < Crd                                                        '   Suffix change from blank to ^ to % as
                    Asterisk = Chr(135)
                    Notes6 = Chr(135) & " Supercritical."
                Case Else
                    ' Asterisk is a class field, so the Else branch must reset it each row.
                    ' Otherwise the previous line's glyph would carry over.
                    Asterisk = ""
            End Select

            ResultsGrid(Wr, 4) = Format(DepD(CursorX), UnitFormat)
            ' A dry line (depth 0) gets no glyph, but the matching note above has already been
            ' set.
            If DepD(CursorX) > 0 Then ResultsGrid(Wr, 4) = ResultsGrid(Wr, 4) & Asterisk  '   depth d decreases from critical.

            ResultsGrid(Wr, 5) = Format(ArDn(CursorX), UnitFormat)                  'Area and Hydraulic Radius d for down
            ResultsGrid(Wr, 6) = Format(HgDn(CursorX), UnitFormat)                  'Hg and Hv d
            ResultsGrid(Wr, 7) = Format(VDn(CursorX), UnitFormat)
            ResultsGrid(Wr, 8) = Format(HvDn(CursorX), UnitFormat)
            ResultsGrid(Wr, 9) = Format((HgDn(CursorX) + HvDn(CursorX)), UnitFormat)    'Eg d = Hg + Hv

            'The number of decimals for Length is 1 for metric. For customary it is 0 for length <1000, else 1.
            ResultsGrid(Wr, 10) = Format(ReachLengths(CursorX), FormatL(ReachLengths(CursorX)))    'Length of the reach of conduit model line X

            ResultsGrid(Wr, 11) = Format(InvU(CursorX), UnitFormat)                 'Invert up, depth u, area u, hgu, and velocity u
            ResultsGrid(Wr, 12) = Format(DepU(CursorX), UnitFormat)                 'Depth up
            Dim udept As Single = Fix(DepU(CursorX) * 1000) / 1000
            Dim undep As Single = Fix(NDepth(CursorX) * 1000) / 1000
            Dim ucd As Single = Fix(DischargeCoeff(CursorX) * 1000) / 1000
            ' The upstream critical mark uses a different glyph from the downstream one and
            ' appears only while ResultsAreCurrent is set.
            If udept = ucd And ResultsAreCurrent And (DepU(CursorX) > 0) Then       'If we are not showing supercritical criteria, then show
                ResultsGrid(Wr, 12) = ResultsGrid(Wr, 12) & Chr(178)              '  a mark for the critical depth condition in
                Notes2 = Chr(178) & " Critical depth."                              '  the Depth column for the U/S Depth.
            End If
            ResultsGrid(Wr, 13) = Format(ArUp(CursorX), UnitFormat)
            ResultsGrid(Wr, 14) = Format(HgUp(CursorX), UnitFormat)
            ResultsGrid(Wr, 15) = Format(VUp(CursorX), UnitFormat)
            ResultsGrid(Wr, 16) = Format(HvUp(CursorX), UnitFormat)
            ResultsGrid(Wr, 17) = Format((HgUp(CursorX) + HvUp(CursorX)), UnitFormat)       'EGu = Hg + Hv

            ResultsGrid(Wr, 18) = Format(ManningN(CursorX), "0.000")                         'Manning's n is always displayed with three decimal places.
            ' Head loss here is EgU minus EgD, not the difference of the energy grade values shown
            ' in columns 9 and 17.
            ResultsGrid(Wr, 19) = Format(EgU(CursorX) - EgD(CursorX), "0.000")               'HL is displayed with 3 decimals for all unit systems.

            ResultsGrid(Wr, 20) = Format(HgJa(CursorX), UnitFormat)
            ' The ic/oc suffix appears only when ICCheck is on and the inlet type is 7. Otherwise
            ' column 20 shows the bare HGL.
            If ICCheck And Inltype(CursorX) = 7 Then                                     'If inlet control is specified for an inlet
                If InlControl(CursorX) = True Then                                  '  A pressure analysis is done with gradient clipped 
                    ResultsGrid(Wr, 20) = ResultsGrid(Wr, 20) & " ic"               '  at the inlet (pivoting on invert up). If eglu is
                    Notes8 = " ic Inlet Control "                                   '  above the inlet (with gradient clipped), the 
                Else                                                                '  gradient is unchanged, the inlet is not 
                    ResultsGrid(Wr, 20) = ResultsGrid(Wr, 20) & " oc"               '  controlling, and that is reported as outlet control.
                    Notes5 = " oc Outlet Control "
                End If
            End If

            ResultsGrid(Wr, 21) = Format(EgJa(CursorX), UnitFormat)    'Hydraulic and Energy grade lines - downstream to upstream
            ' Junction loss is the rise from the line's upstream energy grade to EgJa.
            ResultsGrid(Wr, 22) = Format(EgJa(CursorX) - EgU(CursorX), UnitFormat)

        Next

    End Sub

    Sub UpdateResultsAASHTOGrid()

        SetupResultsGridAASHTO()                                                    'Set up the worksheet for Results

        Notes = ""                                                                  'Blank out notes
        Notes2 = ""                                                                 'Blank out notes
        Notes3 = ""                                                                 'Blank out notes
        Notes4 = ""                                                                 'Blank out notes
        Notes5 = ""                                                                 'Blank out notes
        Notes6 = ""                                                                 'Blank out notes
        Notes7 = ""                                                                 'Blank out notes
        ' In this table Notes8 holds a fixed legend line instead of being blanked, so it shows
        ' regardless of the rows.
        Notes8 = "ᶜ Critical  ⁿ Normal  ᶠ Full"                                     'Legend notes

        ' ho and Eg live outside the loop but are reassigned on every non-channel row before use.
        ' Channel rows never read them.
        Dim ho As Single = 0                                                        'Structure loss
        Dim Eg As Single = 0                                                        'Energy grade drop

        Dim Wr As Integer = 1                                                       'Output row counter

        For CursorX = RepFirst To RepLast Step RepStep                              'Step through circuits to be reported

            Wr = Wr + 1                                                             'Increment output row counter

            If IsDiversion(CursorX) And DivExist Then                               'Flag the diversion lines with 'd' in the line number cell
                ResultsGrid(Wr, 0) = CursorX.ToString & "d"                         '  Indicates that the line diverts away from a trunk 
                Notes7 = "d - Diverts to Line " + DivMateLine(CursorX).ToString
            Else
                ResultsGrid(Wr, 0) = CursorX.ToString
            End If

            ' An empty Line ID falls back to the line number.
            If InLid(CursorX) = "" Then                                             'Line ID
                ResultsGrid(Wr, 1) = CursorX.ToString                               '  or Line Number
            Else
                ResultsGrid(Wr, 1) = InLid(CursorX)
            End If

            Dim Dpt As Single = Fix(DepD(CursorX) * 1000) / 1000
            Dim Ndp As Single = Fix(NDepth(CursorX) * 1000) / 1000
            Dim Crd As Single = Fix(DischargeCoeff(CursorX) * 1000) / 1000
            Select Case Dpt
                Case Crd
                    Asterisk = Chr(185)
                    Notes = Chr(185) & " Critical depth "
                Case Ndp
                    Asterisk = Chr(179)
                    Notes4 = Chr(179) & " Normal depth "
                Case Is < Crd                                                        '   Suffix change from blank to ^ to % as
                    Asterisk = Chr(135)
                    Notes6 = Chr(135) & " Supercritical "
                Case Else
                    Asterisk = ""
            End Select

            ResultsGrid(Wr, 2) = Format(HgDn(CursorX), UnitFormat)                  'HGL down
            If DepD(CursorX) > 0 Then ResultsGrid(Wr, 2) = ResultsGrid(Wr, 2) & Asterisk  '   show asterisk for flows > 0.

            If LType(CursorX) = 0 Then
                ResultsGrid(Wr, 3) = Format((PRise(CursorX) * InchesPerFt), "0")    'Line size - Circular pipes only display Rise/Diam
            ElseIf LType(CursorX) = 3 Then                                          'Channel lines
                ResultsGrid(Wr, 3) = "Channel"
            Else
                ResultsGrid(Wr, 3) = Format((PRise(CursorX) * InchesPerFt), "0") + " x " + Format((PSpan(CursorX) * InchesPerFt), "0") 'Tables displayed as Rise x Span, and denote shape by a trailing r, e, or a.
                Select Case LType(CursorX)
                    Case 1
                        ResultsGrid(Wr, 3) = ResultsGrid(Wr, 3) & "r"
                    Case 2
                        ResultsGrid(Wr, 3) = ResultsGrid(Wr, 3) & "e"
                    Case 4
                        ResultsGrid(Wr, 3) = ResultsGrid(Wr, 3) & "a"
                End Select
            End If

            If BaseNodeCount(CursorX) > 1 Then ResultsGrid(Wr, 3) = ResultsGrid(Wr, 3) & " (" & Format(BaseNodeCount(CursorX), "0") + "b)" 'Multiple barrels following line size

            ResultsGrid(Wr, 4) = Format(QCh(CursorX), UnitFormat)                   'Flow for line

            If LType(CursorX) = 3 Then                                              'If a channel, show dashes except for Flow and Channel
                ' The fill stops at Count - 2, so the last column keeps its default. Column 2 (HGL
                ' down) was written above and is not overwritten.
                For Cell = 5 To ResultsGrid.Columns.Count - 2                       '  Note that the HGL down column is
                    ResultsGrid(Wr, Cell) = "-"                                     '  retained, as well as the comments at the far right.
                Next
            Else
                ResultsGrid(Wr, 5) = Format(ReachLengths(CursorX), FormatL(ReachLengths(CursorX)))     'Length
                Eg = EgU(CursorX) - EgD(CursorX)                                    'Energy grade drop
                ' Energy slope is shown in percent. For example, a drop of 0.5 over a length of
                ' 200 gives 0.5 / 200 * 100 = 0.250.
                ResultsGrid(Wr, 6) = Format((Eg / ReachLengths(CursorX)) * 100, "0.000")    'Slope (energy grade slope)
                ResultsGrid(Wr, 7) = Format(Eg, UnitFormat)
                ResultsGrid(Wr, 8) = Format(VDn(CursorX), UnitFormat)
                ResultsGrid(Wr, 9) = Format(AASHTOLoss(CursorX).Ho, UnitFormat)

                ' Every incoming-flow column (10 to 16) shows a dash when Qi is zero or less.
                If AASHTOLoss(CursorX).Qi > 0 Then                                  'Incoming flow (in cfs >0?)
                    ResultsGrid(Wr, 10) = Format(AASHTOLoss(CursorX).Qi, UnitFormat)    'Incoming flow
                Else
                    ResultsGrid(Wr, 10) = "-"
                End If

                If AASHTOLoss(CursorX).Qi > 0 Then
                    ResultsGrid(Wr, 11) = Format(AASHTOLoss(CursorX).Vi, UnitFormat) + " " + AASHTOLoss(CursorX).ViDepth    'Incoming velocity
                Else
                    ResultsGrid(Wr, 11) = "-"
                End If

                If AASHTOLoss(CursorX).Qi > 0 Then
                    ResultsGrid(Wr, 12) = Format(AASHTOLoss(CursorX).Qi * AASHTOLoss(CursorX).Vi, UnitFormat) 'Momentum
                Else
                    ResultsGrid(Wr, 12) = "-"
                End If

                If AASHTOLoss(CursorX).Qi > 0 Then
                    ResultsGrid(Wr, 13) = Format(((AASHTOLoss(CursorX).Vi) ^ 2) / (2 * Gravity), UnitFormat) 'Velocity head
                Else
                    ResultsGrid(Wr, 13) = "-"
                End If

                If AASHTOLoss(CursorX).Qi > 0 Then
                    ResultsGrid(Wr, 14) = Format(AASHTOLoss(CursorX).Hi, UnitFormat)    'Join Loss
                    ResultsGrid(Wr, 14) = ResultsGrid(Wr, 14) & " " & GetSubscript(AASHTOLoss(CursorX).HiLossLine)
                Else
                    ResultsGrid(Wr, 14) = "-"
                End If

                If AASHTOLoss(CursorX).Qi > 0 Then
                    ' The bend angle is taken from the line named by BendLossLine, shown as a
                    ' whole-number magnitude.
                    ResultsGrid(Wr, 15) = Format(Math.Abs((Ang(AASHTOLoss(CursorX).BendLossLine))), "0") 'Angle
                Else
                    ResultsGrid(Wr, 15) = "-"
                End If

                If AASHTOLoss(CursorX).Qi > 0 Then
                    ResultsGrid(Wr, 16) = Format(AASHTOLoss(CursorX).Hb, UnitFormat)    'Bend Loss
                    ' The loss-line subscript is added only for a positive bend loss. A zero bend
                    ' loss shows the bare value.
                    If AASHTOLoss(CursorX).Hb > 0 Then ResultsGrid(Wr, 16) = ResultsGrid(Wr, 16) & " " & GetSubscript(AASHTOLoss(CursorX).BendLossLine)
                Else
                    ResultsGrid(Wr, 16) = "-"
                End If


                ' The sum uses Hi and Hb even on rows where their cells show dashes.
                ho = AASHTOLoss(CursorX).Ho + AASHTOLoss(CursorX).Hi + AASHTOLoss(CursorX).Hb
                ResultsGrid(Wr, 17) = Format(ho, UnitFormat)                        'Total structure loss

                ' Plunge scales the total by 1.3. For example, 0.40 becomes 0.52.
                If AASHTOLoss(CursorX).Plunge Then                                  '  including 30% increase for Plunge
                    ho = ho * 1.3
                    ResultsGrid(Wr, 18) = Format(ho, UnitFormat)
                Else
                    ResultsGrid(Wr, 18) = "-"
                End If

                ' The bevel halving applies to the already plunge-adjusted value. For example,
                ' 0.52 becomes 0.26, so column 19 reflects both factors.
                If AASHTOLoss(CursorX).Shape Then                                   'Riser with beveled edge
                    ho = ho * 0.5
                    ResultsGrid(Wr, 19) = Format(ho, UnitFormat)
                Else
                    ResultsGrid(Wr, 19) = "-"
                End If

                ' ho here carries both adjustments, and Eg is this row's energy grade drop. For
                ' example, 0.30 + 0.26 = 0.56.
                ResultsGrid(Wr, 20) = Format(Eg + ho, UnitFormat)                   'Total Eg/Hl Added
                ResultsGrid(Wr, 21) = Format(HgJa(CursorX), UnitFormat)             'HGL up
                ' This table marks only inlet control. It reuses Notes2, which the HGL table uses
                ' for the upstream critical note.
                If ICCheck And Inltype(CursorX) = 7 Then                                 'If inlet control is specified for an inlet
                    If InlControl(CursorX) = True Then                              '  A pressure analysis is done with gradient clipped 
                        ResultsGrid(Wr, 21) = ResultsGrid(Wr, 21) & " ic"           '  at the inlet (pivoting on invert up). If eglu is
                        Notes2 = " ic Inlet Control "                               '  above the inlet (with gradient clipped), the 
                    End If                                                          '  gradient is unchanged, the inlet is not 
                End If                                                              '  controlling, and that is reported as outlet control.
                ResultsGrid(Wr, 22) = Format(EndElevations(CursorX), UnitFormat)
            End If

        Next

    End Sub

#End Region

End Class
