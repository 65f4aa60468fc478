Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports System.Math
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Copies the stored values of section SecNo into column 0 of ChInputGrid, where each row is
    ''' one field, then enables the section buttons and syncs the status bar and SecList. Rows 0, 1,
    ''' 3, 5 and 6 are filled.
    ''' </summary>
    Sub UpdateWeirInputGrid()

        ' These first three cells are written before SecNo is checked, so with SecNo = 0 they hold
        ' the index-0 entries while the grid is hidden.
        ChInputGrid.ColumnHeaders(0, 0) = Format(SecNo, "#0")
        ChInputGrid(0, 0) = Format(RiverSta(SecNo), "0.##")
        ChInputGrid(1, 0) = SecId(SecNo)

        If SecNo = 0 Or TotRch = 0 Or TotSec = 0 Then
            ChInputGrid.Visibility = Windows.Visibility.Hidden
        Else
            ChInputGrid.Visibility = Windows.Visibility.Visible
        End If
        If TotSec > 0 Then
            ButNextSec.IsEnabled = True
            ButPrevSec.IsEnabled = True
        Else
            ButNextSec.IsEnabled = False
            ButPrevSec.IsEnabled = False
            ButChSectOk.IsEnabled = False
        End If
        ' This test runs after the TotSec test, so ButChSectOk ends up enabled only when SecNo >
        ' 0. With SecNo = 0 the method returns before any other field is written.
        If SecNo > 0 Then
            ButChSectOk.IsEnabled = True
        Else
            ButChSectOk.IsEnabled = False
            Exit Sub
        End If

        'Fill ChInputGrid
        ChInputGrid(3, 0) = Format(RlCh(SecNo), UnitFormat)
        ' A width or elevation of zero or less leaves the cell blank rather than showing 0.
        If BrWid(SecNo) > 0.0 Then
            ChInputGrid(5, 0) = Format(BrWid(SecNo), UnitFormat)
        Else
            ChInputGrid(5, 0) = ""
        End If

        If HCrdEl(SecNo) > 0.0 Then
            ChInputGrid(6, 0) = Format(HCrdEl(SecNo), UnitFormat)
        Else
            ChInputGrid(6, 0) = ""
        End If
        StatusbarReachDistance()
        StatusbarSection()
        ChInputGrid.Select(1, 0)
        UpdateSecList()
        ' SecList is zero-based while section numbers start at 1, so section 1 is list index 0.
        SecList.SelectedIndex = SecNo - 1
    End Sub
    ''' <summary>
    ''' Fills the same header rows and sets the same buttons as the weir version, then fills the
    ''' culvert rows 11 to 16 and the shape, inlet and material combo boxes.
    ''' </summary>
    Sub UpdateCulvInputGrid()

        ChInputGrid.ColumnHeaders(0, 0) = Format(SecNo, "#0")
        ChInputGrid(0, 0) = Format(RiverSta(SecNo), "0.##")
        ChInputGrid(1, 0) = SecId(SecNo)

        If SecNo = 0 Or TotRch = 0 Or TotSec = 0 Then
            ChInputGrid.Visibility = Windows.Visibility.Hidden
        Else
            ChInputGrid.Visibility = Windows.Visibility.Visible
        End If
        If TotSec > 0 Then
            ButNextSec.IsEnabled = True
            ButPrevSec.IsEnabled = True
        Else
            ButNextSec.IsEnabled = False
            ButPrevSec.IsEnabled = False
            ButChSectOk.IsEnabled = False
        End If
        If SecNo > 0 Then
            ButChSectOk.IsEnabled = True
        Else
            ButChSectOk.IsEnabled = False
            Exit Sub
        End If

        'Fill ChInputGrid
        ChInputGrid(3, 0) = Format(RlCh(SecNo), "#")
        If BrWid(SecNo) > 0.0 Then
            ChInputGrid(5, 0) = Format(BrWid(SecNo), "#")
        Else
            ChInputGrid(5, 0) = ""
        End If

        If HCrdEl(SecNo) > 0.0 Then
            ChInputGrid(6, 0) = Format(HCrdEl(SecNo), UnitFormat)
        Else
            ChInputGrid(6, 0) = ""
        End If

        CulvShape.SelectedIndex = CuShape(SecNo)
        CulvInlet.SelectedIndex = InlEdge(SecNo)
        If NvCh(SecNo) = 0.0 Then
            NvCh(SecNo) = My.Settings.nvConc
            PWT = 1.2
        End If
        CulvNv.SelectedIndex = CulvMat(SecNo)
        Call SetCulvWallThickness(SecNo)
        ' NvCh is always set again here from the material index, whatever it held before. Example:
        ' CulvMat = 2 takes nvCorAlum. An index outside 0 to 5 is reset to 0, the combo box is
        ' moved to 0 and the concrete value is used.
        Select Case CulvMat(SecNo)
            Case 0
                NvCh(SecNo) = My.Settings.nvConc
            Case 1
                NvCh(SecNo) = My.Settings.nvCorSteel
            Case 2
                NvCh(SecNo) = My.Settings.nvCorAlum
            Case 3
                NvCh(SecNo) = My.Settings.nvPVC
            Case 4
                NvCh(SecNo) = My.Settings.nvHDPE
            Case 5
                NvCh(SecNo) = My.Settings.nvCorPoly
            Case Else
                CulvMat(SecNo) = 0
                CulvNv.SelectedIndex = 0
                NvCh(SecNo) = My.Settings.nvConc
        End Select

        If PRise(SecNo) > 0.0 Then
            ChInputGrid(11, 0) = Format(PRise(SecNo), UnitFormat)
        Else
            ChInputGrid(11, 0) = ""
        End If
        ' For shape 0 the span is forced to equal the rise, so a rise of 3 shows a span of 3.
        If CuShape(SecNo) = 0 Then PSpan(SecNo) = PRise(SecNo)
        If PSpan(SecNo) > 0.0 Then
            ChInputGrid(12, 0) = Format(PSpan(SecNo), UnitFormat)
        Else
            ChInputGrid(12, 0) = ""
        End If
        ' Inverts use a test for nonzero rather than greater than zero, so negative inverts are
        ' shown and only exactly zero is blank.
        If InvD(SecNo) <> 0.0 Then
            ChInputGrid(13, 0) = Format(InvD(SecNo), UnitFormat)
        Else
            ChInputGrid(13, 0) = ""
        End If

        If InvU(SecNo) <> 0.0 Then
            ChInputGrid(14, 0) = Format(InvU(SecNo), UnitFormat)
        Else
            ChInputGrid(14, 0) = ""
        End If
        ChInputGrid(15, 0) = Format(Nb(SecNo), "0")
        ChInputGrid(16, 0) = Format(CLStaCulv(SecNo), "0.##")

        StatusbarReachDistance()
        StatusbarSection()
        ChInputGrid.Select(1, 0)

        UpdateSecList()
        SecList.SelectedIndex = SecNo - 1

    End Sub
    ''' <summary>
    ''' Fills the bridge rows: chord elevations, abutment stations and slope, pier pairs and scour
    ''' D50. It also sets the two scour shape combo boxes.
    ''' </summary>
    Sub UpdateBridgeInputGrid()

        ChInputGrid.ColumnHeaders(0, 0) = Format(SecNo, "#0")
        ChInputGrid(0, 0) = Format(RiverSta(SecNo), "0.##")
        ChInputGrid(1, 0) = SecId(SecNo)

        If SecNo = 0 Or TotRch = 0 Or TotSec = 0 Then
            ChInputGrid.Visibility = Windows.Visibility.Hidden
        Else
            ChInputGrid.Visibility = Windows.Visibility.Visible
        End If
        If TotSec > 0 Then
            ButNextSec.IsEnabled = True
            ButPrevSec.IsEnabled = True
        Else
            ButNextSec.IsEnabled = False
            ButPrevSec.IsEnabled = False
            ButChSectOk.IsEnabled = False
        End If
        If SecNo > 0 Then
            ButChSectOk.IsEnabled = True
        Else
            ButChSectOk.IsEnabled = False
            Exit Sub
        End If

        'Fill ChInputGrid
        ChInputGrid(3, 0) = Format(RlCh(SecNo), "#.#")
        If BrWid(SecNo) > 0.0 Then
            ChInputGrid(5, 0) = Format(BrWid(SecNo), UnitFormat)
        Else
            ChInputGrid(5, 0) = ""
        End If

        If HCrdEl(SecNo) > 0.0 Then
            ChInputGrid(6, 0) = Format(HCrdEl(SecNo), UnitFormat)
        Else
            ChInputGrid(6, 0) = ""
        End If

        If LCrdEl(SecNo) > 0.0 Then
            ChInputGrid(7, 0) = Format(LCrdEl(SecNo), UnitFormat)
        Else
            ChInputGrid(7, 0) = ""
        End If

        ' A left abutment station of zero or less shows "0" instead of a blank.
        If StaAbL(SecNo) > 0.0 Then
            ChInputGrid(9, 0) = Format(StaAbL(SecNo), "0.#")
        Else
            ChInputGrid(9, 0) = "0"
        End If

        ' If a right abutment station is set, it is capped at the largest station among points of
        ' StaEl entry SecNo - 1 that have a positive elevation. Example: stations 0, 50 and 120
        ' with positive elevations and StaAbR = 150 give 120. If no point has a positive elevation
        ' the cap is 0.
        If StaAbR(SecNo) > 0.0 Then
            Dim L As Integer
            Dim HistR As Single = 0.0

            L = MaxSecPts
            For Z = 1 To L
                If StaEl(Z, 1, SecNo - 1) > 0.0 Then
                    If StaEl(Z, 0, SecNo - 1) > HistR Then HistR = StaEl(Z, 0, SecNo - 1)
                End If
            Next Z
            If StaAbR(SecNo) > HistR Then StaAbR(SecNo) = HistR
            ChInputGrid(10, 0) = Format(StaAbR(SecNo), "0.#")

        Else

            ' With no right abutment, a default comes from ChType of entry SecNo - 1. Type 0 takes
            ' the station of point 4. Type 1 takes the largest positive-elevation station. Other
            ' types leave row 10 unchanged.
            Select Case ChType(SecNo - 1)
                Case 0
                    ChInputGrid(10, 0) = Format(StaEl(4, 0, SecNo - 1), "0.#")
                Case 1
                    Dim HistR As Single = 0.0, L As Integer

                    L = MaxSecPts
                    For Z = 1 To L
                        If StaEl(Z, 1, SecNo - 1) > 0.0 Then
                            If StaEl(Z, 0, SecNo - 1) > HistR Then HistR = StaEl(Z, 0, SecNo - 1)
                        End If
                    Next Z
                    ChInputGrid(10, 0) = Format(HistR, "0.#")

            End Select
            ' The default shown in row 10 is read back with Val, so it persists in StaAbR. An
            ' empty cell gives 0.
            StaAbR(SecNo) = Val(ChInputGrid(10, 0))

        End If

        ChInputGrid(11, 0) = Format(AbutSl(SecNo), "0.0#")
        ' Each pier uses two rows from row 13 upward, station then width: pier 1 uses rows 13 and
        ' 14, pier 2 uses rows 15 and 16.
        Dim Col As Integer = 13

        For X = 1 To MaxPiers
            If PierStaWid(X, 0, SecNo) > 0.0 Then
                ChInputGrid(Col, 0) = Format(PierStaWid(X, 0, SecNo), "0.#")
            Else
                ChInputGrid(Col, 0) = ""
            End If

            If PierStaWid(X, 1, SecNo) > 0.0 Then
                ChInputGrid(Col + 1, 0) = Format(PierStaWid(X, 1, SecNo), UnitFormat)
            Else
                ChInputGrid(Col + 1, 0) = ""
            End If
            Col += 2
        Next X

        ChInputGrid(22, 0) = Format(ScourD50(SecNo), "0.####")
        ScourPierShape.SelectedIndex = ScourPierShp(SecNo)
        ScourAbutShape.SelectedIndex = ScourAbutShp(SecNo)

        StatusbarReachDistance()
        StatusbarSection()
        ChInputGrid.Select(1, 0)

        UpdateSecList()
        SecList.SelectedIndex = SecNo - 1

    End Sub
    ''' <summary>
    ''' Shows reach RchNo in ReachInputGrid. ButAddNewReach is always enabled and ButReachOk is
    ''' disabled on every path. The grid is hidden when there are no reaches or RchNo is 0.
    ''' </summary>
    Sub UpdateReachInputGrid()
        ButAddNewReach.IsEnabled = True
        If TotRch = 0 Then
            ButNextReach.IsEnabled = False
            ButPrevReach.IsEnabled = False
            ButReachOk.IsEnabled = False
            ReachInputGrid.Visibility = Windows.Visibility.Hidden
            Exit Sub
        End If
        If TotRch > 0 Then
            ButNextReach.IsEnabled = True
            ButPrevReach.IsEnabled = True
            ButReachOk.IsEnabled = False
            If RchNo = 0 Then
                ReachInputGrid.Visibility = Windows.Visibility.Hidden
                Exit Sub
            End If
        End If
        If RchNo > 0 Then
            ReachInputGrid.Visibility = Windows.Visibility.Visible
        End If

        ReachInputGrid.ColumnHeaders(0, 0) = Format(RchNo, "#0")
        ReachInputGrid(0, 0) = ReachId(RchNo)
        ReachInputGrid(2, 0) = Format(XcrdRD(RchNo), UnitFormat)
        ReachInputGrid(3, 0) = Format(YcrdRD(RchNo), UnitFormat)
        ' Only reach 1 may edit rows 2 and 3. For every other reach they are read-only and greyed.
        If RchNo = 1 Then
            ReachInputGrid.Rows(2).IsReadOnly = False
            ReachInputGrid.Rows(2).Foreground = Windows.Media.Brushes.Black
            ReachInputGrid.Rows(3).IsReadOnly = False
            ReachInputGrid.Rows(3).Foreground = Windows.Media.Brushes.Black
        Else
            ReachInputGrid.Rows(2).IsReadOnly = True
            ReachInputGrid.Rows(2).Foreground = Windows.Media.Brushes.DimGray
            ReachInputGrid.Rows(3).IsReadOnly = True
            ReachInputGrid.Rows(3).Foreground = Windows.Media.Brushes.DimGray
        End If
        ReachInputGrid(6, 0) = Format(XcrdR(RchNo), UnitFormat)
        ReachInputGrid(7, 0) = Format(YcrdR(RchNo), UnitFormat)

        Dim RchAccumDistUp As Single = 0.0

        ' Accumulates length over reaches 1 to RchNo. A reach whose DnsRn equals the previous
        ' reach number adds its ChRlc; any other reach restarts the total at its own ChRlc.
        ' Example: lengths 500, 300 and 200 with DnsRn(2) = 1 and DnsRn(3) = 1 give 500, 800, then
        ' 200.
        For X = 1 To RchNo
            If DnsRn(X) = X - 1 Then
                RchAccumDistUp = RchAccumDistUp + ChRlc(X)
            Else
                RchAccumDistUp = ChRlc(X)
            End If
        Next X

        Dim SaveDist As Single
        Dim R1 As Integer
        Dim R3 As Single

        SaveDist = RchAccumDistUp
        ' Splits a distance into hundreds and a remainder in "N+R" form. Example: 1234.6 gives R1
        ' = 12 and R3 = 34.6, shown as "12+35".
        R1 = CInt(Fix(SaveDist / 100))
        R3 = SaveDist - (R1 * 100)
        ReachInputGrid(8, 0) = Format(R1, "0") & "+" & Format(R3, "0")

        ' Row 4 is the total less this reach's own length, and row 8 is the full total. Example: a
        ' total of 800 with ChRlc = 300 shows "5+0" in row 4 and "8+0" in row 8.
        SaveDist = RchAccumDistUp - ChRlc(RchNo)
        R1 = CInt(Fix(SaveDist / 100))
        R3 = SaveDist - (R1 * 100)
        ReachInputGrid(4, 0) = Format(R1, "0") & "+" & Format(R3, "0")

        ReachInputGrid(10, 0) = Format(ChRlc(RchNo), "0")
        ReachInputGrid.Select(0, 0)

    End Sub

End Class
