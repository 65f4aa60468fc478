' Refreshes the main window's results display from per-section result arrays. UpdateResultsGrids
' first sets the walk order (RepFirst, RepLast, RepStep) from ReverseRep, then highlights the
' button for the chosen report and hands off to that report's grid filler, which reads the order
' fields. Afterwards it rebuilds the notes box with a current or not-current message and pulls
' SecNo back into range. UpdateResultsStdGrid writes one grid row per section, starting at row 2,
' and selects the row of the current section.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports Microsoft.VisualBasic.FileIO
Imports C1.WPF
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window

    Public Sub UpdateResultsGrids()

        ' Reversed order walks from TotSec down to 1. With TotSec = 0 the loop in either direction
        ' (1 To 0 Step 1, or 0 To 1 Step -1) runs zero times, so the grid is left with only its
        ' setup rows.
        If ReverseRep Then
            RepFirst = TotSec
            RepLast = 1
            RepStep = -1
        Else
            RepFirst = 1
            RepLast = TotSec
            RepStep = 1
        End If

        ' All four buttons go back to LineColor first, so only the chosen report ends up DarkRed.
        ButResultsStd.Foreground = LineColor
        ButResultsBr.Foreground = LineColor
        ButResultsCulv.Foreground = LineColor
        ButResultsWeir.Foreground = LineColor

        Select Case ReportNumber

            Case 0
                ButResultsStd.Foreground = Brushes.DarkRed
                UpdateResultsStdGrid()
            Case 1
                ButResultsBr.Foreground = Brushes.DarkRed
                UpdateResultsBrGrid()
            Case 2
                ButResultsCulv.Foreground = Brushes.DarkRed
                UpdateResultsCulvGrid()
            Case 3
                ButResultsWeir.Foreground = Brushes.DarkRed
                UpdateWeirResultsGrid()
            ' An out-of-range ReportNumber is stored back as 0 and shows the standard report.
            Case Else
                ReportNumber = 0
                ButResultsStd.Foreground = Brushes.DarkRed
                UpdateResultsStdGrid()
        End Select


        ' Write "current/not current" note:
        If ResultsAreCurrent = False Or TotSec = 0 Then
            ' This runs after the grid filler, so any Notes text a filler set is dropped when
            ' results are stale or there are no sections.
            Notes = ""
        End If


        ' Adjust Run Marquee. Eliminate thickness adjustments from previous versions.
        ResultsGrid.Marquee.StrokeThickness = 1


        '
        '=========================  NOTES ============================
        '
        NotesBox.Document.Blocks.Clear()


        ' Notes and Notes2 appear only in the current-results message. With TotSec = 0 neither
        ' branch runs and the notes box stays empty.
        If ResultsAreCurrent = True And TotSec > 0 Then
            ' Create paragraphs and run and add them to the existing FlowDocument.
            Dim Notesrun1 As New Run
            Notesrun1.Text = "Results "
            Dim Notesbold As New Bold
            Notesbold.Inlines.Add("are current")
            Dim Notesrun2 As New Run
            Notesrun2.Text = " with inputs. "
            Dim Notesrun3 As New Run
            Notesrun3.Text = Notes + " " + Notes2
            Dim NotesPar As New Paragraph
            NotesPar.Inlines.Add(Notesrun1)
            NotesPar.Inlines.Add(Notesbold)
            NotesPar.Inlines.Add(Notesrun2)
            NotesPar.Inlines.Add(Notesrun3)
            NotesBox.Document.Blocks.Add(NotesPar)

        ElseIf ResultsAreCurrent = False And TotSec > 0 Then

            Dim Notesrun1 As New Run
            Notesrun1.Text = "Results "
            Dim Notesbold As New Bold
            Notesbold.Inlines.Add("are NOT current")
            Dim Notesrun2 As New Run
            Notesrun2.Text = " with inputs."
            Dim NotesPar As New Paragraph
            NotesPar.Inlines.Add(Notesrun1)
            NotesPar.Inlines.Add(Notesbold)
            NotesPar.Inlines.Add(Notesrun2)
            NotesBox.Document.Blocks.Add(NotesPar)
        End If

        ' SecNo is forced to 1 and the input grid is rebuilt. With TotSec = 0, SecNo becomes 1,
        ' which is still above TotSec.
        If SecNo = 0 Or SecNo > TotSec Then
            SecNo = 1
            SetupSectionInputGrid()
        End If


    End Sub

    ''' <summary>
    ''' Depends on RepFirst, RepLast and RepStep already being set by UpdateResultsGrids. It also
    ''' clears Notes.
    ''' </summary>
    Public Sub UpdateResultsStdGrid()

        Dim J As Integer


        ' Reset Results Grids
        SetupResultsStdGrid()


        Notes = ""   ' null out any notes

        ' J is incremented before use, so section rows begin at grid row 2 whatever the walk
        ' direction.
        J = 1
        For X = RepFirst To RepLast Step RepStep

            J = J + 1

            ResultsGrid(J, 0) = Format(X, "#0")

            ' The station splits into a part in hundreds and a remainder. For example, 1234.7
            ' gives 12 and 34.7, shown as "12+35".
            Dim LngSta = RiverSta(X)
            Dim StaKM As Integer
            StaKM = CInt(Fix(LngSta / 100))
            Dim StaM As Single
            StaM = LngSta - (StaKM * 100)
            ' A remainder that would round to 100 rolls into the next hundred. For example, 1299.6
            ' shows as "13+00" instead of "12+100".
            If StaM >= 99.5! Then
                StaKM = StaKM + 1
                StaM = 0!
            End If
            ResultsGrid(J, 1) = Format(StaKM, "0") + "+" + Format(StaM, "00")

            ResultsGrid(J, 2) = SecId(X)

            ' Merging is reset on every row and enabled only for structure rows, so their repeated
            ' text in columns 3 to 7 can merge.
            With ResultsGrid.Rows(J)
                .AllowMerging = False
            End With

            If SectionType(X) = "Bridge" Or SectionType(X) = "Culvert" Or SectionType(X) = "Weir" Then

                With ResultsGrid.Rows(J)
                    .AllowMerging = True
                End With

                For Y = 3 To 7
                    ResultsGrid(J, Y) = "See " + SectionType(X) + " tabulation"
                Next

            Else

                ResultsGrid(J, 3) = Format(QTot(X), UnitFormat)
                ResultsGrid(J, 4) = Format(ChInvEl(X), UnitFormat)
                ResultsGrid(J, 5) = Format(ChHGL(X), UnitFormat)
                ResultsGrid(J, 6) = Format(ChEGL(X), UnitFormat)
                ResultsGrid(J, 7) = Format(TopWid(X), UnitFormat)

                ' Shear is shown only past the first section and only when the channel value RlCh
                ' is positive.
                If X > 1 And RlCh(X) > 0! Then
                    ResultsGrid(J, 8) = Format(Shear(X), UnitFormat)
                Else
                    ResultsGrid(J, 8) = "n/a"
                End If

                ResultsGrid(J, 9) = Format(QCh(X), UnitFormat)
                ResultsGrid(J, 10) = Format(ArCh(X), UnitFormat)
                ResultsGrid(J, 11) = Format(VelCh(X), UnitFormat)
                ResultsGrid(J, 12) = Format(NvCh(X), "0.000")

                ' Section 1 shows n/a in the RlCh, RlLOB and RlROB columns.
                If X = 1 Then
                    ResultsGrid(J, 13) = "n/a"
                Else
                    ResultsGrid(J, 13) = Format(RlCh(X), UnitFormat)
                End If

                ResultsGrid(J, 14) = Format(QLOB(X), UnitFormat)
                ResultsGrid(J, 15) = Format(ArLOB(X), UnitFormat)
                ResultsGrid(J, 16) = Format(VelLOB(X), UnitFormat)
                ResultsGrid(J, 17) = Format(NvLOB(X), "0.000")

                If X = 1 Then
                    ResultsGrid(J, 18) = "n/a"
                Else
                    ResultsGrid(J, 18) = Format(RlLOB(X), UnitFormat)
                End If

                ResultsGrid(J, 19) = Format(QROB(X), UnitFormat)
                ResultsGrid(J, 20) = Format(ArROB(X), UnitFormat)
                ResultsGrid(J, 21) = Format(VelROB(X), UnitFormat)
                ResultsGrid(J, 22) = Format(NvROB(X), "0.000")

                If X = 1 Then
                    ResultsGrid(J, 23) = "n/a"
                Else
                    ResultsGrid(J, 23) = Format(RlROB(X), UnitFormat)
                End If

            End If


            ' Selects the row of the section currently being edited so it stays highlighted in the
            ' results grid.
            If X = SecNo Then
                ResultsGrid.Select(J, 0, False)
            End If


        Next


    End Sub


End Class
