' Reads a comma-separated survey file into the window's shared cross-section arrays. The header
' row is scanned for the feature code, easting, northing and elevation columns. The file is then
' reopened up to twice: once to count RS rows for a Downstream import, and once to build the
' sections. Each RS row starts a section located with GetRiverStation, and the XS, LOB and ROB
' rows after it become station-elevation points. Reach lengths then come from consecutive river
' stations, ComputeChCoords and (for Downstream) ReverseCrossSectionPts run per section, and a
' decreasing station sequence clears every section array.
Imports System.Windows

Partial Public Class MainWindow
    Inherits Window

    Public Sub ImportSections(filename As String)
        Dim F As Integer
        Dim S As Integer
        Dim TotSecPts As Integer
        Dim SecCount As Integer
        Dim DirCount As Integer
        Dim BCPt As Point
        Dim SecPt As Point
        Dim XSPt As Point
        Dim dx, dy, LA As Double
        Dim DeltaX, DeltaY, ChDist As Double
        Dim DirDiff As Boolean

        ' A value of -1 means the heading was not found. Headings match only on exact,
        ' case-sensitive equality, and a heading repeated in the header row keeps its last column.
        Dim FeatureCodeCol = -1, XCoordCol = -1, YCoordCol = -1, ElevCol = -1


        Try
            F = FreeFile()
            FileOpen(F, filename, OpenMode.Input)
            Dim strIn = LineInput(F)
            Dim sArr = strIn.Split(","c)
            For X = 0 To UBound(sArr)
                If sArr(X) = ImportFeatureCode Then
                    FeatureCodeCol = X
                End If
                If sArr(X) = ImportXCode Then
                    XCoordCol = X
                End If
                If sArr(X) = ImportYCode Then
                    YCoordCol = X
                End If
                If sArr(X) = ImportElevCode Then
                    ElevCol = X
                End If
            Next
            ' A missing heading stops the import before any section data is touched.
            If FeatureCodeCol = -1 Then
                Msg = "No FeatureCode heading found"
                MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                FileClose(F)
                Exit Sub
            End If
            If XCoordCol = -1 Then
                Msg = "No Easting heading found"
                MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                FileClose(F)
                Exit Sub
            End If
            If YCoordCol = -1 Then
                Msg = "No Northing heading found"
                MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                FileClose(F)
                Exit Sub
            End If

            If ElevCol = -1 Then
                Msg = "No Elevation heading found"
                MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                FileClose(F)
                Exit Sub
            End If
            FileClose(F)

            'Find  Number Of sections
            DirCount = 0
            ' For a Downstream import the RS rows are counted first so that sections can be
            ' numbered in reverse. The count is capped the same way as the main loop: at MaxSec,
            ' and at 6 when My.Settings.IsReg is false.
            If ImportDir = "Downstream" Then
                F = FreeFile()
                FileOpen(F, filename, OpenMode.Input)
                Do Until EOF(F)
                    strIn = LineInput(F)
                    sArr = strIn.Split(","c)
                    ' A row with fewer cells than FeatureCodeCol + 1 throws here or in the main
                    ' loop, and the outer Catch reports a failed import.
                    If sArr(FeatureCodeCol) = "RS" Then
                        DirCount += 1
                    End If
                Loop
                FileClose(F)
                If DirCount = 0 Then
                    Msg = "No Feature Code (RS) was found In this file."
                    MessageBox.Show(Msg, "Import Error", MessageBoxButton.OK)
                    Exit Sub
                End If
                If DirCount > MaxSec Then DirCount = MaxSec
                If Not My.Settings.IsReg And DirCount > 6 Then DirCount = 6
            End If

            SecCount = 0
            TotSec = 0
            SecNo = 0
            TotSecPts = 0
            Dim LastSta_XSPt As Double = 0

            F = FreeFile()
            FileOpen(F, filename, OpenMode.Input)

            Do Until EOF(F)
                strIn = LineInput(F)
                sArr = strIn.Split(","c)
                ' The header row is read again on this pass but falls through the Select unless
                ' its feature code heading is itself one of the codes below.
                Select Case sArr(FeatureCodeCol)
                    Case "RS"
                        If TotSec >= MaxSec Then
                            Msg = "Number Of sections cannot exceed  " & Format(MaxSec, "##0")
                            MessageBox.Show(Msg, "Importing Sections", MessageBoxButton.OK, MessageBoxImage.Information)
                            Exit Do
                        End If

                        If Not My.Settings.IsReg And TotSec >= 6 Then
                            Msg = "We're sorry! Trial Version cannot exceed 6 Sections."
                            MessageBox.Show(Msg, "Trial Version Limit", MessageBoxButton.OK)
                            Exit Do
                        End If

                        ' Resetting the point count makes this section's first point row become
                        ' its reference point at index 1.
                        TotSecPts = 0
                        SecCount += 1

                        ' TotSec counts sections read so far, and SecNo is the array slot they are
                        ' stored in.
                        TotSec = SecCount
                        SecNo = SecCount
                        If ImportDir = "Downstream" And DirCount > 0 Then
                            ' Worked example with DirCount = 4: the 1st RS row goes to slot 4, the
                            ' 2nd to slot 3, and the 4th to slot 1.
                            SecNo = DirCount - SecNo + 1
                        End If

                        ' Val returns 0 for a blank or non-numeric cell instead of raising an
                        ' error.
                        SecPt.X = Val(sArr(XCoordCol))
                        SecPt.Y = Val(sArr(YCoordCol))
                        GetRiverStation(SecPt)

                        'Check for Wrong Import Direction
                        If RlCh(SecNo) < 0 Then
                            ' This check reads RlCh(SecNo) right after GetRiverStation. A negative
                            ' value zeroes TotSec, so the import ends with the failure message.
                            Msg = "It appears that the Sections or Reaches may have been imported in the wrong direction."
                            Msg &= vbCr & "Please try importing again."
                            MessageBox.Show(Msg, "Importing Sections", MessageBoxButton.OK, MessageBoxImage.Information)
                            TotSec = 0
                            Exit Do
                        End If

                        ChType(SecNo) = 1
                    Case "XS", "LOB", "ROB"

                        ' Point rows beyond MaxSecPts for a section are skipped. Point rows before
                        ' the first RS row go to slot 0 because SecNo starts at 0.
                        If TotSecPts < MaxSecPts Then

                            ' The first point is the reference, at station 0. CLSta is its
                            ' straight-line distance to XcrdSCL/YcrdSCL: with the centerline at
                            ' (100,50) and the point at (97,46), dx = 3 and dy = 4, giving 5.
                            If TotSecPts = 0 Then
                                BCPt.X = Val(sArr(XCoordCol))
                                BCPt.Y = Val(sArr(YCoordCol))
                                StaEl(TotSecPts + 1, 0, SecNo) = 0
                                StaEl(TotSecPts + 1, 1, SecNo) = CSng(Val(sArr(ElevCol)))
                                dx = XcrdSCL(SecNo) - BCPt.X
                                dy = YcrdSCL(SecNo) - BCPt.Y
                                LA = Math.Sqrt(dx * dx + dy * dy)
                                CLSta(SecNo) = CSng(LA)
                            Else 'TotSecPts > 0
                                ' Later points are stationed by straight-line distance from the
                                ' reference point, not cumulatively. A point at (103,54) with the
                                ' reference at (97,46) gets station 10.
                                XSPt.X = Val(sArr(XCoordCol))
                                XSPt.Y = Val(sArr(YCoordCol))
                                DeltaX = XSPt.X - BCPt.X
                                DeltaY = XSPt.Y - BCPt.Y
                                ChDist = Math.Sqrt(DeltaX * DeltaX + DeltaY * DeltaY)
                                StaEl(TotSecPts + 1, 0, SecNo) = CSng(ChDist)
                                StaEl(TotSecPts + 1, 1, SecNo) = CSng(Val(sArr(ElevCol)))
                            End If
                            TotSecPts += 1

                            ' TotSecPts was already incremented, so this index refers to the point
                            ' just stored. A later LOB or ROB in the same section overwrites the
                            ' bank station.
                            If sArr(FeatureCodeCol) = "LOB" Then BStaL(SecNo) = StaEl(TotSecPts, 0, SecNo)
                            If sArr(FeatureCodeCol) = "ROB" Then BStaR(SecNo) = StaEl(TotSecPts, 0, SecNo)

                        End If

                End Select
            Loop

            FileClose(F)

            ' The first section has no upstream neighbour, so its reach lengths are zero.
            RlCh(1) = 0
            RlLOB(1) = 0
            RlROB(1) = 0

            For Y = 2 To TotSec
                ' Channel, left and right reach lengths are all the absolute station difference.
                ' For example, stations 120 and 150 give 30.
                RlCh(Y) = Math.Abs(RiverSta(Y) - RiverSta(Y - 1))
                RlLOB(Y) = RlCh(Y)
                RlROB(Y) = RlCh(Y)
            Next Y

            ' ComputeChCoords takes its section from the shared SecNo, so SecNo must be set before
            ' each call.
            For Y = 1 To TotSec
                SecNo = Y
                ComputeChCoords()
            Next Y

            'Reverse Cross-Section
            If ImportDir = "Downstream" Then
                ' The loop variable is SecNo itself, because ReverseCrossSectionPts works on the
                ' section in SecNo.
                For SecNo = 1 To TotSec
                    ReverseCrossSectionPts()
                Next SecNo
            End If

            'Done To Fix Some Old Problem of Sections being entered in the wrong direction using the surveying file
            SecNo = 0

            ' River stations must not decrease from one slot to the next. The first drop shows a
            ' message and clears slots 1 to TotSec, including point rows 0 to MaxSecPts.
            For Y = 1 To TotSec - 1
                If RiverSta(Y) > RiverSta(Y + 1) Then
                    Msg = "It appears that the cross-sections have been imported in the wrong direction."
                    If ImportDir = "Downstream" Then
                        Msg &= vbCr & "Please try importing as looking Upstream."
                    Else
                        Msg &= vbCr & "Please try importing as looking Downstream."
                    End If
                    MessageBox.Show(Msg, "Sections In Wrong Direction", MessageBoxButton.OK)

                    ImportType = ""

                    For X = 1 To TotSec
                        For S = 0 To MaxSecPts
                            StaEl(S, 0, X) = 0
                            StaEl(S, 1, X) = 0
                        Next S
                        RiverSta(X) = 0
                        ChInvEl(X) = 0
                        RlCh(X) = 0
                        RlLOB(X) = 0
                        RlROB(X) = 0

                        BStaL(X) = 0
                        BStaR(X) = 0

                        XcrdSCL(X) = 0
                        YcrdSCL(X) = 0
                        XcrdST(X) = 0
                        YcrdST(X) = 0
                        XcrdSB(X) = 0
                        YcrdSB(X) = 0
                        XcrdSC(X) = 0
                        YcrdSC(X) = 0

                        ChType(X) = 0

                        SectionType(X) = ""
                    Next X

                    TotSec = 0

                    FileClose(F)

                    Exit Sub

                End If
            Next

            'check that Reach No. 1 Has at least 1 section
            DirDiff = False
            ' The warning below appears only when no section lies below ChRlc(1). The import still
            ' continues.
            For Y = 1 To TotSec
                If RiverSta(Y) < ChRlc(1) Then
                    DirDiff = True
                    Exit For
                End If
            Next Y

            If DirDiff = False Then
                Msg = "Reach No. 1 must contain at least one cross-section."
                MessageBox.Show(Msg, "Model Warning", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            ' TotSec is 0 here when no RS row was read or when the direction check inside the loop
            ' ended it.
            If TotSec > 0 Then
                SecNo = 0

                ' SecNo is reset before redrawing so that no single section stays selected.
                DrawingExtents()
                RefreshPlan()

                Msg = TotSec.ToString & " Sections were imported."
                Msg &= vbCr & vbCr & "Adjust the Drawing's Reach Width, Section Lines and Section No. sizes using Model Drawing Preference Sliders."
                MessageBox.Show(Msg, "Import Was Successfull!", MessageBoxButton.OK)
            Else
                Msg = "There was a problem importing."
                MessageBox.Show(Msg, "Import Not Successfull", MessageBoxButton.OK)
                ImportType = ""
            End If

        Catch ex As Exception
            ' Any exception resets the section count and ImportType. Array values already written
            ' are not cleared.
            TotSec = 0
            Msg = "There was a problem importing."
            MessageBox.Show(Msg, "Import Not Successfull", MessageBoxButton.OK)
            ImportType = ""
        Finally
            ' Finally runs on every exit path, including the early Exit Sub branches, which have
            ' already closed the file.
            FileClose(F)
        End Try

    End Sub

End Class
