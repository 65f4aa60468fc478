' Event handlers for the main window's section editing tools: the culvert material, shape and
' inlet dropdowns, the project settings dialog, the window title, a vertical elevation shift,
' stepping the left and right overbank stations, plot option checkboxes, and mirroring a
' cross-section. All of them work on the section picked by SecNo, and index 0 of StaEl and ChInvEl
' is used as a scratch copy of a section. Each edit sets INeedSaved, clears ResultsAreCurrent,
' then redraws with PlotChSec or PlotDirectorCulv and refreshes the input grids. When the next
' section is a Bridge, Culvert or Weir, it inherits the current section's bounding stations, and a
' reversal also passes on its points.
Imports C1.WPF
Imports System.ComponentModel
Imports System.Windows


Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub CulvNv_DropDownClosed(sender As Object, e As EventArgs) Handles CulvNv.DropDownClosed

        'Change Culvert Material
        If StillGridEditing = False And SecNo > 0 Then
            ' StillGridEditing limits undo to one snapshot per editing run, so further dropdown
            ' changes made before the flag is cleared elsewhere add no more undo steps; nothing is
            ' recorded when SecNo is 0.
            SetUndoRedo("Edit " & SectionType(SecNo) & " Section", True)
            StillGridEditing = True
        End If

        ' The dropdown position is stored directly as the material code, so the item order in
        ' CulvNv must match the codes in the Select Case below.
        CulvMat(SecNo) = CulvNv.SelectedIndex
        SetCulvWallThickness(SecNo)
        'Update Manning's n
        Select Case CulvMat(SecNo)
            Case 0 '0 = Concrete
                NvCh(SecNo) = My.Settings.nvConc
            Case 1 '1 = Corrugated Steel
                NvCh(SecNo) = My.Settings.nvCorSteel
            Case 2 '2 = Corrugated Aluminum
                NvCh(SecNo) = My.Settings.nvCorAlum
            Case 3 '3 = polyvinyl chloride (pvc)
                NvCh(SecNo) = My.Settings.nvPVC
            Case 4 '4 = high density polyethylene (hdpe) 
                NvCh(SecNo) = My.Settings.nvHDPE
            Case 5 '5 = Corrugated polyethylene
                NvCh(SecNo) = My.Settings.nvCorPoly

        End Select


        ResultsAreCurrent = False
        INeedSaved = True

        UpdateCulvInputGrid()

        ' The profile is redrawn here only while the span or rise is still zero.
        If PSpan(SecNo) = 0 Or PRise(SecNo) = 0 Then
            PlotDirectorCulv("Profile")
        End If

        ChInputGrid.Select(10, 0, False)
    End Sub

    Private Sub CulvShape_DropDownClosed(sender As Object, e As EventArgs) Handles CulvShape.DropDownClosed

        'Change Culvert Shape
        If StillGridEditing = False And SecNo > 0 Then
            SetUndoRedo("Edit " & SectionType(SecNo) & " Section", True)
            StillGridEditing = True
        End If


        CuShape(SecNo) = CulvShape.SelectedIndex

        'If culvert is pipe, set Span=Rise
        If CuShape(SecNo) = 0 Then
            ' For a pipe the span is forced to equal the rise, e.g. a rise of 3.0 gives a span of
            ' 3.0, and grid row 12 is rewritten to show it.
            PSpan(SecNo) = PRise(SecNo)
            ChInputGrid(12, 0) = Format(PRise(SecNo), UnitFormat)
        End If

        ResultsAreCurrent = False
        INeedSaved = True

        UpdateCulvInputGrid()

        ' A shape change redraws the Section view, while material and inlet changes redraw the
        ' Profile.
        PlotDirectorCulv("Section")

        ChInputGrid.Select(8, 0, False)

        UpdateSecList()
    End Sub

    Private Sub CulvInlet_DropDownClosed(sender As Object, e As EventArgs) Handles CulvInlet.DropDownClosed

        'Change Culvert Inlet
        If StillGridEditing = False And SecNo > 0 Then
            SetUndoRedo("Edit " & SectionType(SecNo) & " Section", True)
            StillGridEditing = True
        End If

        InlEdge(SecNo) = CulvInlet.SelectedIndex


        ResultsAreCurrent = False
        INeedSaved = True

        UpdateCulvInputGrid()

        PlotDirectorCulv("Profile")

        ChInputGrid.Select(9, 0, False)
    End Sub

    Private Sub btnSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnSettings.Click
        'View/Modify Project Settings
        Dim oldgometric As Boolean = GoMetric

        ' GoMetric is read before and after the modal dialog; if the dialog flips the unit system,
        ' the whole project is reset by NewProject, otherwise only the title is refreshed.
        Dim dlg As New ProjSettings

        dlg.ShowDialog()

        If GoMetric <> oldgometric Then
            NewProject()
        Else
            SetWindowTitle()
        End If
    End Sub

    ''' <summary>
    ''' The title is built as name, then licence suffix, then units: with no filename, an empty
    ''' project title, registration on, no licence text and metric units, it reads "New Project -
    ''' Channel Studio " plus AppVersion plus " - Metric Units". The placeholder text or an empty
    ''' ProjTitle is written back to ProjTitle as "New Project".
    ''' </summary>
    Private Sub SetWindowTitle()
        'format the window title
        If ProjTitle = "" Or ProjTitle = "Enter Project Name..." Then
            ProjTitle = "New Project"
        End If

        If CSFilename = "" Then
            Me.Title = ProjTitle & " - Channel Studio " & AppVersion
        Else
            Me.Title = CSFilename & " - Channel Studio " & AppVersion
        End If

        If My.Settings.IsReg = False Then
            Me.Title = Me.Title & " - Trial Version"
        ElseIf My.Settings.License <> "" Then
            Me.Title = Me.Title & " - " & My.Settings.License
        End If

        If GoMetric = True Then
            Me.Title = Me.Title & " - Metric Units"
        Else
            Me.Title = Me.Title & " - U.S. Customary Units"
        End If
    End Sub

    Private Sub ButElAdjust_Click(sender As Object, e As RoutedEventArgs) Handles ButElAdjust.Click
        'adjust channel section elevations vertically
        ImAdjusting = False
        ' Val reads only a leading number, so blank or non-numeric input gives 0 and the handler
        ' exits without changes.
        Dim WS As Single = Val(ElAdjust.Text)

        If WS = 0 Then Exit Sub

        ' The shifted points go into scratch section 0, not the current section, e.g. an elevation
        ' of 100.0 with a shift of -2.5 becomes 97.5. Slots where both station and elevation are
        ' zero stay zero, so empty slots are not raised into real points.
        If SecNo > 0 Then
            For X = 1 To MaxSecPts
                If StaEl(X, 0, SecNo) > 0 Or StaEl(X, 1, SecNo) > 0 Then
                    StaEl(X, 1, 0) = StaEl(X, 1, SecNo) + WS
                Else
                    StaEl(X, 1, 0) = 0
                End If
            Next
            ChInvEl(0) = ChInvEl(SecNo) + WS
        End If

        INeedSaved = True
        ResultsAreCurrent = False

        ' ImAdjusting is turned on before PlotChSec, so the redraw runs with the adjustment flag
        ' set.
        ImAdjusting = True

        PlotChSec()

        ' Only for ChType 0 does grid row 12 show the shifted invert, and it is blanked when the
        ' result is not positive.
        If ChType(SecNo) = 0 Then
            If ChInvEl(0) > 0 Then
                ChInputGrid(12, 0) = Format(ChInvEl(0), UnitFormat)
            Else
                ChInputGrid(12, 0) = ""
            End If
        End If

        ButChSectOk.IsEnabled = True

    End Sub


    Private Sub ButLOBLeft_Click(sender As Object, e As RoutedEventArgs) Handles ButLOBLeft.Click
        'Move left overbank to the left
        For Z = 1 To MaxSecPts
            ' Only slots with a positive elevation count as points; the left bound moves to the
            ' previous slot's station, and Z > 1 keeps the index inside the point range. If no
            ' point's station equals BStaL exactly, the bound stays put.
            If StaEl(Z, 1, SecNo) > 0 Then
                If StaEl(Z, 0, SecNo) = BStaL(SecNo) Then
                    If Z > 1 Then
                        BStaL(SecNo) = StaEl(Z - 1, 0, SecNo)
                        Exit For
                    End If
                End If
            End If
        Next

        'Update bounding stations of following bridge section
        If SecNo < MaxSec And (SectionType(SecNo + 1) = "Bridge" Or SectionType(SecNo + 1) = "Culvert" Or SectionType(SecNo + 1) = "Weir") Then
            ' The following structure section shares the same left bound, so it is kept in step
            ' here.
            BStaL(SecNo + 1) = BStaL(SecNo)
        End If

        INeedSaved = True
        ResultsAreCurrent = False

        PlotChSec()
        UpdateSecInputGrid()

    End Sub

    Private Sub ButLOBRt_Click(sender As Object, e As RoutedEventArgs) Handles ButLOBRt.Click
        'Move left overbank to the right
        For Z = 1 To MaxSecPts
            If StaEl(Z, 1, SecNo) > 0 Then
                If StaEl(Z, 0, SecNo) = BStaL(SecNo) Then
                    'found the bounding station to the left
                    'make sure new bounding station to be checked is not to the right of the right bounding station
                    If Z < MaxSecPts And StaEl(Z + 1, 0, SecNo) < BStaR(SecNo) Then
                        BStaL(SecNo) = StaEl(Z + 1, 0, SecNo)

                        Exit For
                    End If
                End If
            End If
        Next

        'Update bounding stations of following bridge section
        If SecNo < MaxSec And (SectionType(SecNo + 1) = "Bridge" Or SectionType(SecNo + 1) = "Culvert" Or SectionType(SecNo + 1) = "Weir") Then
            BStaL(SecNo + 1) = BStaL(SecNo)
        End If

        INeedSaved = True
        ResultsAreCurrent = False

        PlotChSec()
        UpdateSecInputGrid()

    End Sub

    Private Sub ButROBLeft_Click(sender As Object, e As RoutedEventArgs) Handles ButROBLeft.Click
        'Move right over bank to the Left
        For Z = 1 To MaxSecPts
            If StaEl(Z, 1, SecNo) > 0 Then
                If StaEl(Z, 0, SecNo) = BStaR(SecNo) Then
                    ' The right bound moves left only if the previous station is still right of
                    ' the left bound, e.g. with BStaL 10 and BStaR 20, a previous station of 10
                    ' blocks the move.
                    If StaEl(Z - 1, 0, SecNo) > BStaL(SecNo) Then
                        'Check that station to left will not be less than station of left overbank without accounting for channel elevation
                        BStaR(SecNo) = StaEl(Z - 1, 0, SecNo)
                        Exit For
                    End If
                End If
            End If
        Next

        'Update bounding stations of following bridge section
        If SecNo < MaxSec And (SectionType(SecNo + 1) = "Bridge" Or SectionType(SecNo + 1) = "Culvert" Or SectionType(SecNo + 1) = "Weir") Then
            BStaR(SecNo + 1) = BStaR(SecNo)
        End If

        INeedSaved = True
        ResultsAreCurrent = False

        PlotChSec()
        UpdateSecInputGrid()

    End Sub

    Private Sub ButROBRt_Click(sender As Object, e As RoutedEventArgs) Handles ButROBRt.Click
        'Move right over bank to the Right
        For Z = 1 To MaxSecPts
            If StaEl(Z, 1, SecNo) > 0 Then
                If StaEl(Z, 0, SecNo) = BStaR(SecNo) Then
                    ' AndAlso skips the lookahead on the last slot, and the next slot must hold a
                    ' positive elevation, so the bound never lands on an empty slot.
                    If Z < MaxSecPts AndAlso StaEl(Z + 1, 1, SecNo) > 0 Then
                        BStaR(SecNo) = StaEl(Z + 1, 0, SecNo)

                        Exit For
                    End If
                End If
            End If
        Next

        'Update bounding stations of following bridge section
        If SecNo < MaxSec And (SectionType(SecNo + 1) = "Bridge" Or SectionType(SecNo + 1) = "Culvert" Or SectionType(SecNo + 1) = "Weir") Then
            BStaR(SecNo + 1) = BStaR(SecNo)
        End If

        INeedSaved = True
        ResultsAreCurrent = False

        PlotChSec()
        UpdateSecInputGrid()

    End Sub

    Private Sub CheckPersScale_Click(sender As Object, e As RoutedEventArgs) Handles CheckPersScale.Click

        ' The redraw runs only once the window has loaded.
        If Me.IsLoaded Then
            PlotChSec()
        End If

    End Sub

    Private Sub CheckCLSta_Click(sender As Object, e As RoutedEventArgs) Handles CheckCLSta.Click

        If Me.IsLoaded Then
            PlotChSec()
        End If

    End Sub


    Private Sub ButReverse_Click(sender As Object, e As RoutedEventArgs) Handles ButReverse.Click
        'reverse cross-section points
        ReverseCrossSectionPts()

        ' ImReversing is true only while PlotChSec runs, so only that redraw sees the reversal
        ' flag.
        ImReversing = True

        'save flag and erase results
        INeedSaved = True
        ResultsAreCurrent = False

        'plot results and turn reversing flag off
        PlotChSec()

        ImReversing = False

        'update section input grid
        UpdateSecInputGrid()

        'disable next and previous section buttons
        ButNextSec.IsEnabled = False
        ButPrevSec.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Mirrors the current section about its largest station and rebuilds it through scratch
    ''' section 0, which is cleared before and after use.
    ''' </summary>
    Public Sub ReverseCrossSectionPts()
        'mirror the station/elevation points of the current section
        Dim MaxSta, TempBSta, TempInEffSta, TempInEffEl As Single

        'clear the work section
        For X = 0 To MaxSecPts
            StaEl(X, 0, 0) = 0
            StaEl(X, 1, 0) = 0
        Next

        Y = 0
        MaxSta = FindMaxSta(SecNo)

        'copy points in reverse order into the work section
        For X = MaxSecPts To 1 Step -1
            If StaEl(X, 1, SecNo) > 0 Then
                Y = Y + 1
                StaEl(Y, 0, 0) = MaxSta - StaEl(X, 0, SecNo)
                StaEl(Y, 1, 0) = StaEl(X, 1, SecNo)
            End If
        Next

        'copy the work section back
        For X = 1 To MaxSecPts
            StaEl(X, 0, SecNo) = StaEl(X, 0, 0)
            StaEl(X, 1, SecNo) = StaEl(X, 1, 0)
        Next

        ' The reversed section is always marked as ChType 1.
        ChType(SecNo) = 1

        'clear the work section
        For X = 0 To MaxSecPts
            StaEl(X, 0, 0) = 0
            StaEl(X, 1, 0) = 0
        Next

        'swap the bounding stations
        TempBSta = MaxSta - BStaR(SecNo)
        BStaR(SecNo) = MaxSta - BStaL(SecNo)
        BStaL(SecNo) = TempBSta

        'swap the ineffective flow areas
        Dim TempInEffFlag As Boolean = False
        TempInEffSta = MaxSta - StaInEffR(0, SecNo)
        TempInEffEl = StaInEffR(1, SecNo)
        TempInEffFlag = InEffRB(SecNo)
        InEffRB(SecNo) = InEffLB(SecNo)
        InEffLB(SecNo) = TempInEffFlag
        StaInEffR(0, SecNo) = MaxSta - StaInEffL(0, SecNo)
        StaInEffR(1, SecNo) = StaInEffL(1, SecNo)
        StaInEffL(0, SecNo) = TempInEffSta
        StaInEffL(1, SecNo) = TempInEffEl

        ' An unset ineffective station of 0 mirrors to MaxSta, so that case is reset to 0 to keep
        ' it unset.
        If StaInEffR(0, SecNo) = MaxSta Then
            StaInEffR(0, SecNo) = 0
            StaInEffR(1, SecNo) = 0
        End If

        If StaInEffL(0, SecNo) = MaxSta Then
            StaInEffL(0, SecNo) = 0
            StaInEffL(1, SecNo) = 0
        End If

        'Update following bridge section
        If SecNo < MaxSec Then
            ' A following structure section receives a full copy of the reversed points, invert,
            ' channel type and bounds, so the two sections stay identical.
            If SectionType(SecNo + 1) = "Bridge" Or SectionType(SecNo + 1) = "Culvert" Or SectionType(SecNo + 1) = "Weir" Then
                For X = 1 To MaxSecPts
                    StaEl(X, 0, SecNo + 1) = StaEl(X, 0, SecNo)
                    StaEl(X, 1, SecNo + 1) = StaEl(X, 1, SecNo)
                Next
                ChInvEl(SecNo + 1) = ChInvEl(SecNo)
                ChType(SecNo + 1) = ChType(SecNo)
                BStaL(SecNo + 1) = BStaL(SecNo)
                BStaR(SecNo + 1) = BStaR(SecNo)
            End If
        End If

        ' The centre-line station is mirrored last, using the same MaxSta as the points.
        CLSta(SecNo) = MaxSta - CLSta(SecNo)
    End Sub

End Class
