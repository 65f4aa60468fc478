' Configures and fills the Quick Results FlexGrid and its notes box for the section numbered
' SecNo. When SecNo, TotRch or TotSec equals Nothing, the grid is hidden and nothing else is
' built. Otherwise the code fixes column widths and header styling, clears every row, makes the
' grid visible, then adds a fixed set of labelled rows chosen by SectionType(SecNo) before calling
' the matching UpdateQuickRes...Grid routine to fill in values. The row-header indices set here
' fix which row each quantity occupies. Finally the notes box is rebuilt from ResultsAreCurrent,
' TotSec and the types of the current and previous sections.
Imports System.Windows
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.Windows.Controls.Primitives

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rebuilds the grid from scratch on every call, so calling it again after SecNo, units or
    ''' section types change gives a fresh layout rather than an appended one. The order matters:
    ''' styling first, then Rows.Clear, then visibility, then rows and headers, then the value
    ''' update, then the notes box.
    ''' </summary>
    Public Sub SetupQuickResultsGrid()
        ' Subroutine used to custom-configure the FlexGrid that displays Quick Results

        If SecNo = Nothing Or TotRch = Nothing Or TotSec = Nothing Then
            ' Comparing with Nothing matches the type's default value, such as 0 for a number, so
            ' a zero in any of the three takes this path; the notes box and the row contents are
            ' left as they were.
            QuickResultsGrid.Visibility = Visibility.Hidden
            ChInputLabel.Content = "Section Output"
        Else
            ' Column 0 readonly header properties
            With QuickResultsGrid.RowHeaders
                ' The row-header column carries the quantity labels; a fixed 135-unit width with
                ' right alignment keeps each label flush against the data beside it.
                .Columns(0).Width = New GridLength(135)
                CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Right
            End With

            ' Data grid (left) properties
            QuickResultsGrid.Columns(0).Width = New GridLength(185)
            ' Column 0 gets a fixed 185-unit width; the last column is later given star width so
            ' it takes whatever space remains.
            CType(QuickResultsGrid.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Left
            ' ShowMarquee is assigned the string "False", which Visual Basic converts to the
            ' Boolean False.
            With QuickResultsGrid

                ' Turn off the marquee selector
                .ShowMarquee = ("False")

            End With

            ' Column header format
            With QuickResultsGrid.ColumnHeaders
                ' Header row is 25 units tall, centred and bold so the section number stands out
                ' above the data.
                .Rows(0).Height = 25
                CType(.Rows(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
                ' The header cell just below shows SecNo through the "#0" pattern, so 7 displays
                ' as "7" and any fractional part is rounded away with no decimals.
                CType(.Rows(0), C1.WPF.FlexGrid.RowCol).FontFamily = New FontFamily("Arial Bold")

                ' Column headers = current section number
                .Item(0, 0) = Format(SecNo, "#0")

            End With

            ' Cell top-left property - quick section number column
            With QuickResultsGrid
                ' Labels the corner cell, right aligned so it reads into the section-number header
                ' beside it.
                .TopLeftCells(0, 0) = "Section Number "
                CType(.TopLeftCells.Columns(0), C1.WPF.FlexGrid.RowCol).HeaderHorizontalAlignment = HorizontalAlignment.Right
                CType(.TopLeftCells.Columns(0), C1.WPF.FlexGrid.RowCol).HeaderFontFamily = New FontFamily("Arial Bold")
            End With

            ' Grid initialization

            ' Start clean
            QuickResultsGrid.Rows.Clear()

            ' Make grid visible for collapsing to work.
            ' If invisible during a collasping process (when item is selected) and then later made visible, will not appear collapsed.
            QuickResultsGrid.Visibility = Visibility.Visible

            ' An empty section type is treated as a channel; any type matched by no Case adds no
            ' rows, leaves QuickResultsLabel unchanged and calls no update routine.
            Select Case (SectionType(SecNo))
                Case "Channel", ""
                    QuickResultsLabel.Content = "Channel Section Output"

                    ' Define row and columns and meta data for the Quick Results grid
                    With QuickResultsGrid
                        ' Channel layout has 13 base rows, plus 3 when SecNo > 1, plus 1 more when
                        ' the section numbered SecNo - 1 is a Channel. Example: SecNo = 1 gives 13
                        ' rows; SecNo = 4 with section 3 a Bridge gives 16; with section 3 a
                        ' Channel gives 17.
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        ' Slope, reach length and energy loss compare against a previous section,
                        ' so these rows exist only when there is a section numbered below SecNo.
                        If SecNo > 1 Then
                            .Rows.Add(New Row)
                            .Rows.Add(New Row)
                            .Rows.Add(New Row)
                            ' The shear row is added only when the previous section is also a
                            ' Channel; this test must match the one guarding the row-16 header
                            ' below.
                            If SectionType(SecNo - 1) = "Channel" Then
                                .Rows.Add(New Row)
                            End If
                        End If

                        ' Column formatting
                        .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
                        ' Both data columns are read-only, so the grid needs at least two columns
                        ' for Columns(1) to exist.
                        .Columns(0).IsReadOnly = True
                        .Columns(1).IsReadOnly = True

                        ' Row headers
                        ' add unit system functionality
                        .RowHeaders(0, 0) = "River Station (" & UnitFeet & ") "
                        ' Units are appended from UnitFeet, UnitQ, UnitVel, UnitSlope and
                        ' UnitStress, so the labels follow whatever unit strings those fields hold
                        ' when this runs.
                        .RowHeaders(1, 0) = "Name "
                        .RowHeaders(2, 0) = "Water Surface Elev (" & UnitFeet & ") "
                        .RowHeaders(3, 0) = "Velocity Head (" & UnitFeet & ") "
                        .RowHeaders(4, 0) = "E.G. Elev (" & UnitFeet & ") "
                        .RowHeaders(5, 0) = "Critical W.S. Elev (" & UnitFeet & ") "
                        .RowHeaders(6, 0) = "Total Q (" & UnitQ & ") "
                        .RowHeaders(7, 0) = "Top Width (" & UnitFeet & ") "
                        .RowHeaders(8, 0) = "Wetted Perimeter (" & UnitFeet & ") "
                        .RowHeaders(9, 0) = "Total Velocity (" & UnitVel & ") "
                        .RowHeaders(10, 0) = "Total Conveyance (" & UnitFeet & ") "
                        .RowHeaders(11, 0) = "Min. Channel Elev (" & UnitFeet & ") "
                        .RowHeaders(12, 0) = "Alpha "
                        ' Uses the same conditions as the row adds above, so no header is written
                        ' to a row index that was not created.
                        If SecNo > 1 Then
                            .RowHeaders(13, 0) = "E.G. Slope (" & UnitSlope & ") "
                            .RowHeaders(14, 0) = "Reach Length (" & UnitFeet & ") "
                            .RowHeaders(15, 0) = "Energy Loss (" & UnitFeet & ") "
                            If SectionType(SecNo - 1) = "Channel" Then
                                .RowHeaders(16, 0) = "Max. Shear (" & UnitStress & ")"
                            End If
                        End If

                    End With

                    ' Format the Quick Results grid to maximize the width of the data columns
                    With QuickResultsGrid
                        ' The last column gets star width with a minimum of 1, so it fills the
                        ' remaining grid width; UpdateQuickResChGrid then runs only when SecNo is
                        ' positive.
                        .Columns(.Columns.Count - 1).MinWidth = 1
                        .Columns(.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
                    End With

                    ' Populate the Quick Results grid

                    If SecNo > 0 Then UpdateQuickResChGrid()

                ' Bridge layout is a fixed 23 rows, indices 0 to 22, regardless of SecNo or
                ' neighbouring section types.
                Case "Bridge"
                    QuickResultsLabel.Content = "Bridge Section Output"
                    With QuickResultsGrid
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)

                        .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
                        .Columns(0).IsReadOnly = True
                        .Columns(1).IsReadOnly = True

                        ' Row headers
                        ' add unit system functionality
                        .RowHeaders(0, 0) = "River Station (" & UnitFeet & ") "
                        .RowHeaders(1, 0) = "Name "
                        .RowHeaders(2, 0) = "HGL Upstream (" & UnitFeet & ") "
                        .RowHeaders(3, 0) = "Vel Upstream (" & UnitVel & ") "
                        .RowHeaders(4, 0) = "Vel Hd Upstream (" & UnitFeet & ") "
                        .RowHeaders(5, 0) = "EGL Upstream (" & UnitFeet & ") "
                        .RowHeaders(6, 0) = "Total Q (" & UnitQ & ") "
                        .RowHeaders(7, 0) = "Q Bridge (" & UnitQ & ") "
                        .RowHeaders(8, 0) = "Q Overtop (" & UnitQ & ") "
                        .RowHeaders(9, 0) = "Overtop Depth (" & UnitFeet & ") "
                        .RowHeaders(10, 0) = "Top Width (" & UnitFeet & ") "
                        .RowHeaders(11, 0) = "Energy Loss (" & UnitFeet & ") "
                        ' This row is a heading that splits hydraulic results (rows 0 to 11) from
                        ' scour results (rows 13 to 22).
                        .RowHeaders(12, 0) = "SCOUR RESULTS "
                        .RowHeaders(13, 0) = "Bed Material, D50 (" & UnitInch & ") "
                        .RowHeaders(14, 0) = "Critical Velocity (" & UnitVel & ") "
                        .RowHeaders(15, 0) = "Scour LOB (" & UnitFeet & ") "
                        .RowHeaders(16, 0) = "Scour Channel (" & UnitFeet & ") "
                        .RowHeaders(17, 0) = "Scour ROB (" & UnitFeet & ") "
                        .RowHeaders(18, 0) = "Pier Nose Shape "
                        .RowHeaders(19, 0) = "Scour Pier 1 (" & UnitFeet & ") "
                        .RowHeaders(20, 0) = "Scour Pier 2 (" & UnitFeet & ") "
                        .RowHeaders(21, 0) = "Scour Pier 3 (" & UnitFeet & ") "
                        .RowHeaders(22, 0) = "Scour Pier 4 (" & UnitFeet & ") "

                    End With

                    ' Format the Quick Results grid to maximize the width of the data columns
                    With QuickResultsGrid
                        .Columns(.Columns.Count - 1).MinWidth = 1
                        .Columns(.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
                    End With

                    ' Values are filled only after every row and header exists, and only for a
                    ' positive SecNo.
                    If SecNo > 0 Then UpdateQuickResBrGrid()

                Case "Culvert"

                    QuickResultsLabel.Content = "Culvert Section Output"

                    With QuickResultsGrid
                        ' Culvert layout is a fixed 15 rows, indices 0 to 14.
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)

                        .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
                        .Columns(0).IsReadOnly = True
                        .Columns(1).IsReadOnly = True

                        ' Row headers
                        ' add unit system functionality
                        .RowHeaders(0, 0) = "River Station (" & UnitFeet & ") "
                        .RowHeaders(1, 0) = "Name "
                        .RowHeaders(2, 0) = "HGL Upstream (" & UnitFeet & ") "
                        .RowHeaders(3, 0) = "Vel Upstream (" & UnitVel & ") "
                        .RowHeaders(4, 0) = "Vel Hd Upstream (" & UnitFeet & ") "
                        .RowHeaders(5, 0) = "EGL Upstream (" & UnitFeet & ") "
                        .RowHeaders(6, 0) = "Total Q (" & UnitQ & ") "
                        .RowHeaders(7, 0) = "Q Culvert (" & UnitQ & ") "
                        .RowHeaders(8, 0) = "Q Overtop (" & UnitQ & ") "
                        .RowHeaders(9, 0) = "Overtop Depth (" & UnitFeet & ") "
                        .RowHeaders(10, 0) = "Top Width (" & UnitFeet & ") "
                        .RowHeaders(11, 0) = "Energy Loss (" & UnitFeet & ") "
                        ' Rows 12 to 14 hold culvert-specific control and headwater values in
                        ' place of the bridge's scour block.
                        .RowHeaders(12, 0) = "Culvert Control "
                        .RowHeaders(13, 0) = "Hw (" & UnitFeet & ") "
                        .RowHeaders(14, 0) = "Hw/D "

                    End With

                    ' Format the Quick Results grid to maximize the width of the data columns
                    With QuickResultsGrid
                        .Columns(.Columns.Count - 1).MinWidth = 1
                        .Columns(.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
                    End With

                    If SecNo > 0 Then UpdateQuickResCulvGrid()

                Case "Weir"
                    QuickResultsLabel.Content = "Inline Weir Section Output"

                    ' Define row and columns and meta data for the Quick Results grid
                    With QuickResultsGrid
                        ' Weir layout is a fixed 10 rows, indices 0 to 9; its headers carry units
                        ' for the hydraulic values only.
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)
                        .Rows.Add(New Row)

                        .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
                        .Columns(0).IsReadOnly = True
                        .Columns(1).IsReadOnly = True

                        ' Row headers
                        .RowHeaders(0, 0) = "River Station (" & UnitFeet & ") "
                        .RowHeaders(1, 0) = "Name "
                        .RowHeaders(2, 0) = "Water Surface Elev (" & UnitFeet & ") "
                        .RowHeaders(3, 0) = "Velocity (" & UnitVel & ") "
                        .RowHeaders(4, 0) = "E.G. Elev (" & UnitFeet & ") "
                        .RowHeaders(5, 0) = "Total Q (" & UnitQ & ") "
                        .RowHeaders(6, 0) = "Depth (" & UnitFeet & ") "
                        .RowHeaders(7, 0) = "Top Width (" & UnitFeet & ") "
                        .RowHeaders(8, 0) = "Weir Type "
                        .RowHeaders(9, 0) = "Weir Coefficient "

                    End With

                    ' Format the Quick Results grid to maximize the width of the data columns
                    With QuickResultsGrid
                        .Columns(.Columns.Count - 1).MinWidth = 1
                        .Columns(.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
                    End With

                    ' Fills the weir rows, again only when SecNo is positive.
                    If SecNo > 0 Then UpdateQuickResWeirGrid()
            End Select

            ' Section Notes Box
            If SecNo = 0 Then
            Else
                ' Clear Notes box (all text and formatting)
                NotesBoxQuickRes.Document.Blocks.Clear()

                ' Each call clears the notes box first; a TotSec of zero or less leaves it empty.
                ' Otherwise it shows one paragraph saying whether the results are current, plus
                ' optional lines below.
                If ResultsAreCurrent And TotSec > 0 Then ' If Results up-to-date

                    ' The sentence is split into three inlines so that only the middle phrase is
                    ' bold.
                    Dim notestext1 As New Run
                    notestext1.Text = "Results "

                    Dim notestext2 As New Bold
                    notestext2.Inlines.Add("are current")

                    Dim notestext3 As New Run
                    ' vbCr ends each piece of text, so every later run in the same paragraph
                    ' starts on its own line.
                    notestext3.Text = " with inputs." & vbCr

                    Dim notesparagraph As New Paragraph
                    notesparagraph.Inlines.Add(notestext1)
                    notesparagraph.Inlines.Add(notestext2)
                    notesparagraph.Inlines.Add(notestext3)

                    Dim notestext As New Run
                    ' When the previous section is a Bridge or Culvert, the result spans two
                    ' sections back. In the expression, subtraction binds before &, so SecNo - "2"
                    ' is computed as a number: SecNo = 5 gives "Results from Section 3 to Section
                    ' 5."
                    If SectionType(SecNo - 1) = "Bridge" Or SectionType(SecNo - 1) = "Culvert" Then
                        notestext = New Run
                        notestext.Text = "Results from Section " & SecNo - 2.ToString & " to Section " & SecNo.ToString & "." & vbCr
                        notesparagraph.Inlines.Add(notestext)
                    End If

                    ' Flags a channel whose water surface ChHGL lies no more than 0.01 * SIFt
                    ' above |Cd + ChInvEl|. Example: ChHGL = 100.005, Cd + ChInvEl = 100.0, SIFt =
                    ' 1 gives 0.005 <= 0.01, so the note is added. With And, both sides are
                    ' evaluated even for a non-channel section.
                    If SectionType(SecNo) = "Channel" And ChHGL(SecNo) - Math.Abs(Cd(SecNo) + ChInvEl(SecNo)) <= 0.01 * SIFt Then
                        notestext = New Run
                        notestext.Text = "At or below critical depth." & vbCr
                        notesparagraph.Inlines.Add(notestext)
                    End If

                    ' The paragraph is added only after every optional run, so the notes appear in
                    ' the order built.
                    NotesBoxQuickRes.Document.Blocks.Add(notesparagraph)

                ElseIf Not ResultsAreCurrent And TotSec > 0 Then ' If Results out-of-date (no results at all counts, so condition can be false only when TotSec>0)

                    ' Out-of-date results get a single paragraph with "are NOT current" in bold,
                    ' and none of the range or critical-depth lines.
                    Dim notestext1 As New Run
                    notestext1.Text = "Results "

                    Dim notestext2 As New Bold
                    notestext2.Inlines.Add("are NOT current")

                    Dim notestext As New Run
                    notestext.Text = " with inputs." & vbCr

                    Dim notesparagraph As New Paragraph
                    notesparagraph.Inlines.Add(notestext1)
                    notesparagraph.Inlines.Add(notestext2)
                    notesparagraph.Inlines.Add(notestext)

                    ' Only this one paragraph is shown while results are stale.
                    NotesBoxQuickRes.Document.Blocks.Add(notesparagraph)

                End If
            End If
        End If
    End Sub
End Class
