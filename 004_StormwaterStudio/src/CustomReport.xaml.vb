' Lets the user build one of two custom report layouts by picking field names from a fixed
' catalogue into an ordered column list, then saves the layout as a delimited string in the user
' settings. The window reads the shared values ReportNum, CustomCols and CustomColName when it
' loads, so these must describe the report being edited before it is shown. While the window is
' open, the add, remove and move buttons change only the second list. Nothing shared changes until
' OK, which rewrites the column names for ReportNum, rebuilds the settings string and updates that
' report's column count. Selecting a field in either list shows its description.
Imports System.Windows
Imports System.Windows.Controls

Public Class CustomReport

    ''' <summary>
    ''' Centers the window horizontally in the work area (the screen minus the taskbar) and places
    ''' it 30% of the spare height from the top, so it sits a little above center. Example: a 1920 x
    ''' 1040 work area and an 800 x 600 window give Left = 560 and Top = 132. Width and Height must
    ''' already be fixed numbers from the markup, since no layout pass has run yet.
    ''' </summary>
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim ScreenH = SystemParameters.WorkArea.Height
        Dim ScreenW = SystemParameters.WorkArea.Width
        Me.Left = (ScreenW - Me.Width) * 0.5
        Me.Top = (ScreenH - Me.Height) * 0.3
    End Sub

    ''' <summary>
    ''' Commits the edited column list for ReportNum. Column slots are 1-based: slot 0 is only
    ''' cleared, slots 1 to CustomCols hold the chosen names in list order, and slot CustomCols + 1
    ''' holds the report name, which is where the Loaded handler looks for it.
    ''' </summary>
    Private Sub ButOk_Click(sender As Object, e As RoutedEventArgs) Handles ButOk.Click
        Dim N As Integer = 0
        ' The count is taken from the list itself, and the Loaded handler later reads CustomCols
        ' as the column count for this report.
        CustomCols = CustomFieldsList2.Items.Count

        ' Clear column assignments
        For CursorX = 0 To MaxCustomCols
            ' Each slot has four sub-entries, 0 to 3, and all are blanked so names left from a
            ' longer earlier layout do not survive after a shorter list is written. Only sub-entry
            ' 0, the display name, is written in this file.
            For ColumnIndex = 0 To 3
                CustomColName(ReportNum, CursorX, ColumnIndex) = ""
            Next
        Next

        ' Load new column headers
        For Each Item As String In CustomFieldsList2.Items
            ' N counts from 1, matching the 1-based slots read back by the heading loop below and
            ' by the Loaded handler.
            N = N + 1
            CustomColName(ReportNum, N, 0) = Item
            ' Called once per column, after the column's name is stored in sub-entry 0, with the
            ' slot number and field name.
            GetCustomReportItems(ReportNum, N, Item)
        Next

        ' The settings string starts with the column count, then each column name, the report name
        ' and the omit flag, all joined by a bar. Example: columns Line No. and HGL Up, name
        ' Custom1 and the box unchecked give "2|Line No.|HGL Up|Custom1|False".
        CustomHeadings = CustomCols.ToString

        For CursorX = 1 To CustomCols
            CustomHeadings = CustomHeadings & "|" & CustomColName(ReportNum, CursorX, 0)
        Next

        ' Add report name to header. Set default if none given.
        If CustomReportName.Text = "" Then CustomReportName.Text = "Custom" & ReportNum.ToString
        ' The report name goes in the slot just after the last column so the Loaded handler can
        ' read it back at CustomCols + 1.
        CustomColName(ReportNum, CustomCols + 1, 0) = CustomReportName.Text
        CustomHeadings = CustomHeadings & "|" & CustomReportName.Text

        ' Set IdNo parameter
        CustomHeadings = CustomHeadings & "|" & CheckOmitLineNo.IsChecked

        ' Only reports 1 and 2 are persisted. For any other ReportNum the column names are still
        ' rewritten, but no setting or per-report count changes. The omit flag is kept as the last
        ' field so the Loaded handler can test it with EndsWith("True").
        Select Case ReportNum
            Case 1
                My.Settings.SettingCustomReport1 = CustomHeadings
                CustomCols1 = CustomCols
            Case 2
                My.Settings.SettingCustomReport2 = CustomHeadings
                CustomCols2 = CustomCols
        End Select

        Close()
    End Sub

    ''' <summary>
    ''' Cancel discards the list edits: nothing shared is touched while editing, so closing is
    ''' enough.
    ''' </summary>
    Private Sub ButCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Fills the catalogue list and restores the saved layout. The catalogue holds 106 fixed field
    ''' names at indexes 0 to 105. The same strings are the keys GetTooltip matches, so renaming one
    ''' here needs the matching Case label there too.
    ''' </summary>
    Private Sub CustomReport_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Dim FieldList(105) As String

        FieldList(0) = "Area Id"
        FieldList(1) = "Area Dn"
        FieldList(2) = "Area Up"
        FieldList(3) = "Benching"
        FieldList(4) = "Bypass Line No."
        FieldList(5) = "Capacity"
        FieldList(6) = "Capacity %"
        FieldList(7) = "Clogging Factor"
        FieldList(8) = "Cover Dn"
        FieldList(9) = "Cover Up"
        FieldList(10) = "Critical Depth"
        FieldList(11) = "Cross Slope, Sw"
        FieldList(12) = "Cross Slope, Sx"
        FieldList(13) = "Curb Length"
        FieldList(14) = "Deflection Angle"
        FieldList(15) = "Depth Dn"
        FieldList(16) = "Depth Up"
        FieldList(17) = "Depth/Dia"
        FieldList(18) = "Downstream Line No."
        FieldList(19) = "Drainage Area"
        FieldList(20) = "Efficiency"
        FieldList(21) = "EGL Dn"
        FieldList(22) = "EGL Up"
        FieldList(23) = "EGL Junction"
        FieldList(24) = "Energy Loss"
        FieldList(25) = "Flow Rate"
        FieldList(26) = "Freeboard"
        FieldList(27) = "Friction Slope Ave"
        FieldList(28) = "Grate Area"
        FieldList(29) = "Grate Length"
        FieldList(30) = "Grate Width"
        FieldList(31) = "Ground/Rim Elev Dn"
        FieldList(32) = "Ground/Rim Elev Up"
        FieldList(33) = "Gutter Depth"
        FieldList(34) = "Gutter Slope"
        FieldList(35) = "Gutter Spread"
        FieldList(36) = "Gutter Width"
        FieldList(37) = "HGL Dn"
        FieldList(38) = "HGL Up"
        FieldList(39) = "HGL Jnct"
        FieldList(40) = "HGL Jump Up"
        FieldList(41) = "HGL Jump Dn"
        FieldList(42) = "Incr CxA"
        FieldList(43) = "Incr Q"
        FieldList(44) = "Inlet Depth"
        FieldList(45) = "Inlet Efficiency"
        FieldList(46) = "Inlet ID"
        FieldList(47) = "Inlet ID DnStr"
        FieldList(48) = "Inlet Lt"
        FieldList(49) = "Inlet Location"
        FieldList(50) = "Inlet Spread"
        FieldList(51) = "Inlet Time"
        FieldList(52) = "Intensity System"
        FieldList(53) = "Intensity Inlet"
        FieldList(54) = "Invert Dn"
        FieldList(55) = "Invert Up"
        FieldList(56) = "Jump Len"
        FieldList(57) = "Jump Loc"
        FieldList(58) = "Junction Type"
        FieldList(59) = "Known Q"
        FieldList(60) = "Line ID"
        FieldList(61) = "Line ID Wide"
        FieldList(62) = "Line Length"
        FieldList(63) = "Line No."
        FieldList(64) = "Line Size"
        FieldList(65) = "Line Slope"
        FieldList(66) = "Line Type"
        FieldList(67) = "Local Depression"
        FieldList(68) = "Mannings n Gutter"
        FieldList(69) = "Mannings n Pipe"
        FieldList(70) = "Minor Loss"
        FieldList(71) = "Normal Depth"
        FieldList(72) = "Pipe Travel Time"
        FieldList(73) = "Q Bypass"
        FieldList(74) = "Q Captured"
        FieldList(75) = "Q Carryover"
        FieldList(76) = "Q Total"
        FieldList(77) = "Riprap FHWA Class"
        FieldList(78) = "Riprap D50 Rock Size"
        FieldList(79) = "Riprap Apron Depth"
        FieldList(80) = "Riprap Apron Length"
        FieldList(81) = "Riprap Velocity"
        FieldList(82) = "Rise"
        FieldList(83) = "Runoff Coeff.(C)"
        FieldList(84) = "Runoff Id"
        FieldList(85) = "Span"
        FieldList(86) = "Tc System"
        FieldList(87) = "Throat Ht"
        FieldList(88) = "To Line"
        FieldList(89) = "Total Area"
        FieldList(90) = "Total CxA"
        FieldList(91) = "Total Runoff"
        FieldList(92) = "Velocity Ave"
        FieldList(93) = "Velocity Dn"
        FieldList(94) = "Velocity Factor"
        FieldList(95) = "Velocity Full"
        FieldList(96) = "Velocity Head Dn"
        FieldList(97) = "Velocity Head Up"
        FieldList(98) = "Velocity Normal"
        FieldList(99) = "Velocity Up"
        FieldList(100) = "Weir Depth"
        FieldList(101) = "Weir Elev"
        FieldList(102) = "Weir Flow"
        FieldList(103) = "Weir Length"
        FieldList(104) = "X"
        FieldList(105) = "Y"

        ' The catalogue is bound through ItemsSource, while the column list is filled through
        ' Items. The second list must stay unbound, because WPF does not allow Items.Add, Remove
        ' or Insert on a control whose ItemsSource is set.
        CustomFieldsList1.ItemsSource = FieldList
        CustomFieldsList2.Items.Clear()
        ' Rebuilds the column list from slots 1 to CustomCols of this report, and with CustomCols
        ' at 0 the list stays empty. CustomCols must be the count for ReportNum, not the count
        ' left over from the other report.
        If CustomCols > 0 Then
            For CursorX = 1 To CustomCols
                CustomFieldsList2.Items.Add(CustomColName(ReportNum, CursorX, 0))
            Next
        End If

        ' An unset name slot reads as Nothing, which the next line treats the same as an empty
        ' string, giving a default such as Custom2.
        CustomReportName.Text = CustomColName(ReportNum, CustomCols + 1, 0)
        If CustomReportName.Text = Nothing Then CustomReportName.Text = "Custom" & ReportNum.ToString

        ' Set Column Line # omit value
        CheckOmitLineNo.IsChecked = False
        ' The omit flag is the last field of the saved string, so EndsWith reads it without
        ' splitting. The setting for the current report must be a non-null string, or EndsWith
        ' would throw.
        Select Case ReportNum
            Case 1
                If My.Settings.SettingCustomReport1.EndsWith("True") Then CheckOmitLineNo.IsChecked = True
            Case 2
                If My.Settings.SettingCustomReport2.EndsWith("True") Then CheckOmitLineNo.IsChecked = True
        End Select
    End Sub

    ''' <summary>
    ''' Appends the catalogue selection to the end of the column list. Duplicates are not checked,
    ''' so a field can appear more than once.
    ''' </summary>
    Private Sub ButAdd_Click(sender As Object, e As RoutedEventArgs) Handles ButAdd.Click
        Dim BS As String = CustomFieldsList1.SelectedItem
        ' With nothing selected SelectedItem is Nothing, and in Visual Basic that also compares
        ' equal to an empty string.
        If BS = Nothing Then Exit Sub

        Dim N = CustomFieldsList2.Items.Count
        ' The list is capped at MaxCustomCols entries. When N has already reached the cap, an
        ' error box is shown and nothing is added.
        If N < MaxCustomCols Then
            CustomFieldsList2.Items.Add(BS)
            CustomFieldsList2.Items.Refresh()
            Exit Sub
        Else
            Msg = "Maximum number of report columns, " & MaxCustomCols.ToString & ", has been reached."
            MessageBox.Show(Msg, "Build Custom Report", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Removes every selected column one at a time. Each pass removes the current SelectedItem and
    ''' reads it again, and the loop ends once SelectedItem comes back as Nothing.
    ''' </summary>
    Private Sub ButRemove_Click(sender As Object, e As RoutedEventArgs) Handles ButRemove.Click
        If CustomFieldsList2.Items.Count < 1 Then Exit Sub
        Dim BR As String = ""
        While True
            BR = CustomFieldsList2.SelectedItem
            If BR <> Nothing Then
                CustomFieldsList2.Items.Remove(BR)
                CustomFieldsList2.Items.Refresh()
            Else
                Exit While
            End If
        End While
    End Sub

    ''' <summary>
    ''' Moves the selected column one place up by inserting a copy above it and then deleting the
    ''' original, which the insert has pushed to N + 1. Example: [A, B, C] with B at 1 becomes [B,
    ''' A, B, C], then removing index 2 leaves [B, A, C].
    ''' </summary>
    Private Sub ButMoveUp_Click(sender As Object, e As RoutedEventArgs) Handles ButMoveUp.Click
        Dim BS As String = CustomFieldsList2.SelectedItem
        If BS = Nothing Then Exit Sub

        Dim N As Integer = CustomFieldsList2.SelectedIndex
        ' This covers both the first entry, which cannot move up, and an index of -1.
        If N < 1 Then Exit Sub
        CustomFieldsList2.Items.Insert(N - 1, BS)
        N = N + 1
        CustomFieldsList2.Items.RemoveAt(N)
        CustomFieldsList2.Items.Refresh()
        ' Reselecting by value keeps the moved entry highlighted, so repeated clicks keep moving
        ' it, and ScrollIntoView keeps it visible in a long list.
        CustomFieldsList2.SelectedItem = BS
        CustomFieldsList2.ScrollIntoView(CustomFieldsList2.SelectedItem)
    End Sub

    ''' <summary>
    ''' Moves the selected column one place down by deleting it and reinserting it at N + 1 in the
    ''' shortened list. Example: [A, B, C] with B at 1 becomes [A, C] and then [A, C, B].
    ''' </summary>
    Private Sub ButMoveDn_Click(sender As Object, e As RoutedEventArgs) Handles ButMoveDn.Click
        Dim BS As String = CustomFieldsList2.SelectedItem
        If BS = Nothing Then Exit Sub

        Dim N As Integer = CustomFieldsList2.SelectedIndex
        ' The upper bound leaves the last entry where it is, since N + 1 would pass the end of the
        ' list.
        If N >= 0 And N < CustomFieldsList2.Items.Count - 1 Then
            CustomFieldsList2.Items.RemoveAt(N)
            CustomFieldsList2.Items.Insert(N + 1, BS)
            CustomFieldsList2.Items.Refresh()
            CustomFieldsList2.SelectedItem = BS
            CustomFieldsList2.ScrollIntoView(CustomFieldsList2.SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' Maps a catalogue field name to the description shown under the lists. Matching is on the
    ''' exact string, so each name in FieldList needs an identical Case label. Any name without one,
    ''' including Nothing when a selection is cleared, returns an empty string.
    ''' </summary>
    Function GetTooltip(field As String) As String
        Dim str As String = ""

        Select Case field
            Case "Area Id"
                str = "User-defined Area Id as input on the Runoff Input tab. Same as Runoff Id."
            ' Area Id and Runoff Id share the same text, as do Downstream Line No. and To Line
            ' further down.
            Case "Runoff Id"
                str = "User-defined Area Id as input on the Runoff Input tab. Same as Runoff Id."
            Case "Area Dn"
                str = "The cross-sectional area of flow at the downstream end of the line."
            Case "Area Up"
                str = "The cross-sectional area of flow at the upstream end of the line."
            Case "Benching"
                str = "Selected structure shaping as Depressed, Flat, Half, Full or Improved."
            Case "Bypass Line No."
                str = "The line which receives target bypass flows."
            Case "Capacity"
                str = "Full-flow capacity of the line as per Manning’s equation, S set to the slope of the invert."
            Case "Capacity %"
                str = "Percentage of full-flow capacity, Qactual/Qcapacity x 100."
            Case "Clogging Factor"
                str = "Inlet Clogging Factor per Inlet Design Settings."
            Case "Cover Dn"
                str = "The distance from the Ground/Rim Elev Dn to the top of the downstream end of the line."
            Case "Cover Up"
                str = "The distance from the Ground/Rim Elev Up to the top of the upstream end of the line."
            Case "Critical Depth"
                str = "The depth at minimum specific energy, Yc."
            Case "Cross Slope, Sw"
                str = "The cross slope of the gutter section."
            Case "Cross Slope, Sx"
                str = "The cross slope of the pavement section. Also Channel and Drop Grate side slopes."
            Case "Curb Length"
                str = "The length of opening for curb and drop curb inlets."
            Case "Deflection Angle"
                str = "Angle between the line in question and a line projecting upstream of the downstream line."
            Case "Depth Dn"
                str = "Depth of flow at the downstream end of the line."
            Case "Depth Up"
                str = "Depth of flow at the upstream end of the line."
            Case "Depth/Dia"
                str = "Depth of flow / Line Rise (Dia)."
            Case "Downstream Line No."
                str = "The number of the line, the line in question connects to at its downstream end."
            Case "To Line"
                str = "The number of the line, the line in question connects to at its downstream end."
            Case "Drainage Area"
                str = "Area of land contributing to runoff for the line or inlet in question. Not the total."
            Case "Easting, X"
                str = "The X, or Easting coordinate of the upstream end of the line."
            Case "Efficiency"
                str = "Actual flow (q) divided by the full-flow capacity (Q) of the Line. Expressed as percent."
            Case "EGL Dn"
                str = "Energy grade line at the downstream end of the line. HGL Dn plus velocity head."
            Case "EGL Up"
                str = "Energy grade line at the upstream end of the line. HGL Up plus velocity head."
            Case "EGL Junction"
                str = "Energy grade line in the junction at the upstream end."
            Case "Energy Loss"
                str = "Energy loss due to pipe friction. Equals the average friction slope times the line length."
            Case "Flow Rate"
                str = "The flow, Q, used to calculate the HGL in the system."
            Case "Freeboard"
                str = "Distance from the HGL Junction to the Ground/Rim elevation."
            Case "Friction Slope Ave"
                str = "Average slope of the energy grade line, or S, per Manning’s equation."
            Case "Grate Area"
                str = "The clear opening area of the inlet grate."
            Case "Grate Length"
                str = "The longitudinal length of the inlet grate."
            Case "Grate Width"
                str = "The transverse width of the inlet grate."
            Case "Ground/Rim Elev Dn"
                str = "The elevation of the ground or rim as entered for the downstream line of the line."
            Case "Ground/Rim Elev Up"
                str = "The elevation of the ground or rim as entered at the upstream end of the line."
            Case "Gutter Depth"
                str = "Depth of flow in the gutter upstream of the inlet."
            Case "Gutter Slope"
                str = "Longitudinal slope of the gutter."
            Case "Gutter Spread"
                str = "Width of flow in the gutter upstream of the inlet."
            Case "Gutter Width"
                str = "The transverse width of the gutter."
            Case "HGL Dn"
                str = "Hydraulic grade line at the downstream end of the line."
            Case "HGL Up"
                str = "Hydraulic grade line at the upstream end of the line. Does not include the minor loss. "
            Case "HGL Jnct"
                str = "Hydraulic grade line in the junction at the upstream end of the line. HGL Up plus the Minor Loss."
            Case "HGL Jump Up"
                str = "The elevation of the water surface at the initial depth (upstream side) of a hydraulic jump."
            Case "HGL Jump Dn"
                str = "The elevation of the water surface at the sequent depth of a hydraulic jump."
            Case "Incr CxA"
                str = "Runoff coefficient, C, times the Drainage Area for the individual catchment."
            Case "Incr Q"
                str = "(Incr CxA) x Intensity. Also known as Q catchment or Runoff to the individual inlet."
            Case "Inlet Depth"
                str = "Depth of flow at the inlet face."
            Case "Inlet Efficiency"
                str = "Q Captured divided by Q Catchment expressed as a percentage."
            Case "Inlet ID"
                str = "User-defined text to describe the inlet."
            Case "Inlet ID DnStr"
                str = "Inlet Id of the Downstream Line. See also, Bypass Line No."
            Case "Inlet Location"
                str = "Sag, where Gutter Slope = 0 or on grade where Gutter Slope > 0."
            Case "Inlet Lt"
                str = "Curb opening length required to capture 100% of gutter flow."
            Case "Inlet Spread"
                str = "Width of flow at the inlet."
            Case "Inlet Time"
                str = "User defined travel time of the Drainage Area."
            Case "Intensity System"
                str = "The computed intensity at a given point or node in the pipe system based on Tc."
            Case "Intensity Inlet"
                str = "The computed intensity at a given inlet based on Inlet Time."
            Case "Invert Dn"
                str = "Invert elevation at the downstream end of the line."
            Case "Invert Up"
                str = "Invert elevation at the upstream end of the line."
            Case "Jump Len"
                str = "Length of the hydraulic jump. Distance upstream from the sequent to initial depth."
            Case "Jump Loc"
                str = "Location of the hydraulic jump. Distance from the downstream end of the line to the sequent depth."
            Case "Junction Type"
                str = "Type of structure, Manhole, Curb Inlet, Headwall, etc."
            Case "Known Q"
                str = "Additional, user-defined flows injected into the system at the upstream end of the line."
            Case "Line ID"
                str = "User-defined description for the line."
            Case "Line ID Wide"
                str = "Same as Line ID but with a wider column."
            Case "Line Length"
                str = "Length of the line from center-to-center of junctions."
            Case "Line No."
                str = "The number of the Line."
            Case "Line Size"
                str = "The line Rise and Span reported in one column. Includes number of barrels."
            Case "Line Slope"
                str = "Slope of the line. Invert (Up – Invert Dn) / Line Length."
            Case "Line Type"
                str = "Circular, Elliptical, Rectangular, Arch, Channel."
            Case "Local Depression"
                str = "Amount of vertical depression specified for the inlet. Measured from the projection of Cross Slope, Sx."
            Case "Mannings n Gutter"
                str = "N-value of the gutter section."
            Case "Mannings n Pipe"
                str = "N-value of the line."
            Case "Minor Loss"
                str = "Energy loss across the junction"
            Case "Northing, Y"
                str = "The Y, or Northing coordinate of the upstream end of the line."
            Case "Normal Depth"
                str = "Depth per Manning's equation."
            Case "Pipe Travel Time"
                str = "Line Length divided by Average Velocity."
            Case "Q Bypass"
                str = "Flow that is not captured by an inlet and bypassed to the bypass target line."
            Case "Q Captured"
                str = "Flow captured by the inlet."
            Case "Q Carryover"
                str = "Q Bypassed from upstream inlet(s)."
            Case "Q Total"
                str = "Q Catchment plus Q Carryover. Total gutter flow to this inlet."
            Case "Riprap FHWA Class"
                str = "FHWA Design Standard."
            Case "Riprap D50 Rock Size"
                str = "Minimum rock size."
            Case "Riprap Apron Depth"
                str = "Riprap apron required depth."
            Case "Riprap Apron Length"
                str = "Riprap apron required length."
            Case "Riprap Velocity"
                str = "Velocity at the end of riprap."
            Case "Rise"
                str = "Height of the pipe."
            Case "Runoff Coeff.(C)"
                str = "Rational method runoff coefficient."
            Case "Span"
                str = "Width of the pipe. Also bottom width of Channel."
            Case "Tc System"
                str = "System time of concentration in minutes."
            Case "Throat Ht"
                str = "Vertical distance of the inlet throat opening measured from the projection of cross slope, Sx."
            Case "Total Area"
                str = "Total drainage area contributing to flow at a given point in the system."
            Case "Total CxA"
                str = "Sum of incremental CxA’s down to a given point in the system."
            Case "Total Runoff"
                str = "Total CxA x Intensity System."
            Case "Velocity Ave"
                str = "Average velocity in the line."
            Case "Velocity Dn"
                str = "Velocity at the downstream end of the line."
            Case "Velocity Factor"
                str = "Average actual velocity (v) divided by full-flow velocity (V). Expressed as a ratio."
            Case "Velocity Full"
                str = "Velocity at Full flow capacity."
            Case "Velocity Normal"
                str = "Velocity at Normal Depth per Manning's equation."
            Case "Velocity Up"
                str = "Velocity at the upstream end of the line."
            Case "Velocity Head Dn"
                str = "Velocity head at the downstream end of the line."
            Case "Velocity Head Up"
                str = "Velocity head at the upstream end of the line."
            Case "Vel Head Jump Dn"
                str = "Velocity head at the sequent depth of the jump."
            Case "Vel Head Jump Up"
                str = "Velocity head at the initial depth of the jump."
            Case "Weir Depth"
                str = "Depth of flow over weir crest."
            Case "Weir Elev"
                str = "Weir crest elevation."
            Case "Weir Flow"
                str = "Overtopping flow."
            Case "Weir Length"
                str = "Weir crest length."
            Case "X"
                str = "The X coordinate of the upstream end of the Line."
            Case "Y"
                str = "The Y coordinate of the upstream end of the Line."
        End Select

        Return str
    End Function

    ''' <summary>
    ''' SelectedItem is an Object passed to a String parameter. When the selection is cleared it is
    ''' Nothing and the description empties.
    ''' </summary>
    Private Sub CustomFieldsList1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CustomFieldsList1.SelectionChanged
        FieldDescr.Text = GetTooltip(CustomFieldsList1.SelectedItem)
    End Sub

    Private Sub CustomFieldsList2_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CustomFieldsList2.SelectionChanged
        ' This also fires when removing or moving entries changes the selection, so the
        ' description follows the highlighted column.
        FieldDescr.Text = GetTooltip(CustomFieldsList2.SelectedItem)
    End Sub
End Class
