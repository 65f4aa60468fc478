' Manages the culvert slots shown in the main window's list: clearing one slot, rebuilding the
' list text, following the selection, and copying one slot's inputs into another. Each culvert is
' an index into many parallel arrays held by the window, so every operation touches that same
' index across all of them. A selection sets CulvNo, and Clear and Paste then act on it. Copy only
' records CopyCulvNo and enables Paste, which does the actual transfer. After a change, the input
' grid, output grid, list and plot are refreshed in that order, and INeedSaved is set.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Resets slot C to its blank state. Most values become zero or empty, but a few defaults are
    ''' not zero: Manning's n comes from the nvConc user setting, the barrel count is 1, and the
    ''' starting HGL expression is "(dc+D)/2".
    ''' </summary>
    Private Sub ClearCulvert(ByVal C As Integer)
        NPoints(C) = 0
        CulvId(C) = ""
        CuShape(C) = 0
        InlEdge(C) = 0
        CulvertManningN(C) = My.Settings.nvConc
        PRise(C) = 0
        PSpan(C) = 0
        InvD(C) = 0
        CulvLength(C) = 0
        InvU(C) = 0
        ' One barrel rather than zero, so a cleared slot still describes a usable barrel count.
        BarrelCount(C) = 1
        SkewAng(C) = 0
        TopWidth(C) = 0
        TopElev(C) = 0
        CrestLength(C) = 0
        ' StartHG holds an expression string, not a number, so its default is the text itself.
        StartHG(C) = "(dc+D)/2"
        CuQMethod(C) = 0
        QMin(C) = 0
        QMax(C) = 0
        QIncr(C) = 0
        DAreaCu(C) = 0
        CulvertRunoffCoefficient(C) = 0
        CulvertTimeOfConcentration(C) = 0
        KnownElev(C) = 0
        TopType(C) = 0
        CenterlineStation(C) = 0
        ScourDropHt(C) = 0
        ScourSoilType(C) = 0
        ScourStdDev(C) = 0
        ScourShear(C) = 0
        ScourPI(C) = 0

        ' The result tables are indexed (culvert, point) from 0 through MaxPts inclusive. They are
        ' zeroed so a cleared slot shows no stale results.
        For ItemIndex = 0 To MaxPts
            FlowTable(C, ItemIndex) = 0
            FlowTotalTable(C, ItemIndex) = 0
            CulvertChannelVelocityTable(C, ItemIndex) = 0
            FroudeTable(C, ItemIndex) = 0
            DownstreamVelocityTable(C, ItemIndex) = 0
            UpstreamVelocityTable(C, ItemIndex) = 0
            DownstreamDepthTable(C, ItemIndex) = 0
            UpstreamDepthTable(C, ItemIndex) = 0
            CriticalDepthTable(C, ItemIndex) = 0
            NormalDepthTable(C, ItemIndex) = 0
            HglDownDepthTable(C, ItemIndex) = 0
            HglDownTable(C, ItemIndex) = 0
            HglUpTable(C, ItemIndex) = 0
            HglEnergyTable(C, ItemIndex) = 0
            HglJunction1Table(C, ItemIndex) = 0
            HglJunction2Table(C, ItemIndex) = 0
            EglDownDepthTable(C, ItemIndex) = 0
            EglDownTable(C, ItemIndex) = 0
            EglUpTable(C, ItemIndex) = 0
            EglJunctionTable(C, ItemIndex) = 0
            VelocityHeadJunction1Table(C, ItemIndex) = 0
            VelocityHeadJunction2Table(C, ItemIndex) = 0
            JumpTable(C, ItemIndex) = False
            InletControlFlagTable(C, ItemIndex) = False
            InletCtl(C, ItemIndex) = 0
            JumpLengthTable(C, ItemIndex) = 0
            JumpThresholdTable(C, ItemIndex) = 0
            RoadTopWidth(C, ItemIndex) = 0
            Scourhs(C, ItemIndex) = 0
            ScourWs(C, ItemIndex) = 0
            ScourLs(C, ItemIndex) = 0
            ScourVs(C, ItemIndex) = 0
        Next ItemIndex

        ' TopStaEl puts the culvert index last (point, 0 or 1, culvert), unlike the result tables,
        ' which put it first.
        For QIndex = 0 To MaxSecPts
            TopStaEl(QIndex, 0, C) = 0
            TopStaEl(QIndex, 1, C) = 0
        Next QIndex

        ' Marks the project as changed, then redraws every view that shows this slot.
        INeedSaved = True
        UpdateCulvInputGrid()
        UpdateCulvOutputGrid()
        UpdateCulvList()
        PlotDirectorCulv()
    End Sub

    ''' <summary>
    ''' Builds one entry for every slot from 1 to Max, including empty ones. List position i
    ''' therefore always stands for culvert i+1, which the selection handler relies on.
    ''' </summary>
    Public Sub UpdateCulvList()
        Dim CulvStr As String
        Dim SizeStr As String
        Dim CulvListArray As ArrayList = New ArrayList
        CulvListArray.Clear()

        For ItemIndex = 1 To Max
            ' A slot counts as occupied only when its ID is non-empty. Other fields may hold
            ' values while the slot is still shown as empty.
            If CulvId(ItemIndex) <> "" Then
                CulvStr = Format(ItemIndex, "#0") + " - " + CulvId(ItemIndex) + vbCr
                If CuShape(ItemIndex) = 0 Then
                    ' Shape code 0 shows only the rise, multiplied by InchesPerFt and rounded to a
                    ' whole number by the "##0" format.
                    SizeStr = Format((PRise(ItemIndex) * InchesPerFt), "##0")
                Else
                    ' Every other shape code shows rise x span, with both values converted and
                    ' rounded the same way.
                    SizeStr = Format((PRise(ItemIndex) * InchesPerFt), "##0") + " x " + Format((PSpan(ItemIndex) * InchesPerFt), "##0")
                End If
                ' A zero rise blanks the size, so only the shape name follows the ID line.
                If PRise(ItemIndex) = 0 Then
                    SizeStr = ""
                End If
                CulvStr = CulvStr + "     " + SizeStr + " " + GetCulvShape(CuShape(ItemIndex))
            Else
                ' An empty slot shows its number and a dash, with a second line holding a space,
                ' keeping the same two-line layout as occupied entries.
                CulvStr = Format(ItemIndex, "0") + " -" + vbCr + " "
            End If
            CulvListArray.Add(CulvStr)
        Next

        ' A new ArrayList is assigned on every call, so the list rebinds to the fresh content.
        CulvertList.ItemsSource = CulvListArray
    End Sub

    Private Sub CulvertList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CulvertList.SelectionChanged
        ' Ignores selection events raised before the window has finished loading.
        If Not Me.IsLoaded Then Exit Sub
        ' SelectedIndex is -1 when nothing is selected, which would otherwise map to slot 0.
        If CulvertList.SelectedIndex < 0 Then Exit Sub
        ' Converts the zero-based list position back to the one-based slot number.
        CulvNo = CulvertList.SelectedIndex + 1

        UpdateCulvInputGrid()
        UpdateCulvOutputGrid()
        ' The plot data is rebuilt before PlotDirectorCulv draws from it.
        UpdateCulvPlotData(1)
        PlotDirectorCulv()
    End Sub

    Private Sub MenuClearCulvList_Click(sender As Object, e As RoutedEventArgs) Handles MenuClearCulvList.Click
        ' Acts on the slot last chosen in the list, through CulvNo.
        ClearCulvert(CulvNo)
    End Sub

    Private Sub MenuCopyCulvList_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyCulvList.Click
        If Not Me.IsLoaded Then Exit Sub
        ' Only the source index is stored. The data is read at paste time, so edits made to the
        ' source between Copy and Paste are carried over.
        CopyCulvNo = CulvNo
        MenuPasteCulvList.IsEnabled = True
    End Sub

    Private Sub MenuPasteCulvList_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteCulvList.Click
        ' Rejects a CopyCulvNo of 0, which is its value after a paste, and any out-of-range index.
        If CopyCulvNo >= 1 And CopyCulvNo <= Max Then
            ' Pasting a slot onto itself does nothing, and Paste stays enabled.
            If CopyCulvNo <> CulvNo Then
                CulvId(CulvNo) = CulvId(CopyCulvNo)
                CuShape(CulvNo) = CuShape(CopyCulvNo)
                InlEdge(CulvNo) = InlEdge(CopyCulvNo)
                CulvertManningN(CulvNo) = CulvertManningN(CopyCulvNo)
                PRise(CulvNo) = PRise(CopyCulvNo)
                PSpan(CulvNo) = PSpan(CopyCulvNo)
                InvD(CulvNo) = InvD(CopyCulvNo)
                CulvLength(CulvNo) = CulvLength(CopyCulvNo)
                InvU(CulvNo) = InvU(CopyCulvNo)
                BarrelCount(CulvNo) = BarrelCount(CopyCulvNo)
                SkewAng(CulvNo) = SkewAng(CopyCulvNo)
                TopWidth(CulvNo) = TopWidth(CopyCulvNo)
                TopElev(CulvNo) = TopElev(CopyCulvNo)
                CrestLength(CulvNo) = CrestLength(CopyCulvNo)
                StartHG(CulvNo) = StartHG(CopyCulvNo)
                CuQMethod(CulvNo) = CuQMethod(CopyCulvNo)
                QMin(CulvNo) = QMin(CopyCulvNo)
                QMax(CulvNo) = QMax(CopyCulvNo)
                QIncr(CulvNo) = QIncr(CopyCulvNo)
                DAreaCu(CulvNo) = DAreaCu(CopyCulvNo)
                CulvertRunoffCoefficient(CulvNo) = CulvertRunoffCoefficient(CopyCulvNo)
                CulvertTimeOfConcentration(CulvNo) = CulvertTimeOfConcentration(CopyCulvNo)
                KnownElev(CulvNo) = KnownElev(CopyCulvNo)
                TopType(CulvNo) = TopType(CopyCulvNo)
                CenterlineStation(CulvNo) = CenterlineStation(CopyCulvNo)
                ScourDropHt(CulvNo) = ScourDropHt(CopyCulvNo)
                ScourSoilType(CulvNo) = ScourSoilType(CopyCulvNo)
                ScourStdDev(CulvNo) = ScourStdDev(CopyCulvNo)
                ScourShear(CulvNo) = ScourShear(CopyCulvNo)
                ScourPI(CulvNo) = ScourPI(CopyCulvNo)

                ' User-entered flows are indexed (item, culvert) and start at 1, not 0.
                For ItemIndex = 1 To MaxUserQs
                    CuUserQsID(ItemIndex, CulvNo) = CuUserQsID(ItemIndex, CopyCulvNo)
                    CuUserQs(ItemIndex, CulvNo) = CuUserQs(ItemIndex, CopyCulvNo)
                Next ItemIndex

                For ItemIndex = 0 To MaxSecPts
                    TopStaEl(ItemIndex, 0, CulvNo) = TopStaEl(ItemIndex, 0, CopyCulvNo)
                    TopStaEl(ItemIndex, 1, CulvNo) = TopStaEl(ItemIndex, 1, CopyCulvNo)
                Next ItemIndex

                NPoints(CulvNo) = NPoints(CopyCulvNo)

                ' The target's result tables are zeroed rather than copied, so it shows no results
                ' until they are computed again.
                For ItemIndex = 0 To MaxPts
                    FlowTable(CulvNo, ItemIndex) = 0
                    FlowTotalTable(CulvNo, ItemIndex) = 0
                    CulvertChannelVelocityTable(CulvNo, ItemIndex) = 0
                    DownstreamVelocityTable(CulvNo, ItemIndex) = 0
                    FroudeTable(CulvNo, ItemIndex) = 0
                    UpstreamVelocityTable(CulvNo, ItemIndex) = 0
                    DownstreamDepthTable(CulvNo, ItemIndex) = 0
                    UpstreamDepthTable(CulvNo, ItemIndex) = 0
                    CriticalDepthTable(CulvNo, ItemIndex) = 0
                    NormalDepthTable(CulvNo, ItemIndex) = 0
                    HglDownDepthTable(CulvNo, ItemIndex) = 0
                    HglDownTable(CulvNo, ItemIndex) = 0
                    HglUpTable(CulvNo, ItemIndex) = 0
                    HglEnergyTable(CulvNo, ItemIndex) = 0
                    HglJunction1Table(CulvNo, ItemIndex) = 0
                    HglJunction2Table(CulvNo, ItemIndex) = 0
                    EglDownDepthTable(CulvNo, ItemIndex) = 0
                    EglDownTable(CulvNo, ItemIndex) = 0
                    EglUpTable(CulvNo, ItemIndex) = 0
                    EglJunctionTable(CulvNo, ItemIndex) = 0
                    VelocityHeadJunction1Table(CulvNo, ItemIndex) = 0
                    VelocityHeadJunction2Table(CulvNo, ItemIndex) = 0
                    JumpTable(CulvNo, ItemIndex) = False
                    InletControlFlagTable(CulvNo, ItemIndex) = False
                    InletCtl(CulvNo, ItemIndex) = 0
                    JumpLengthTable(CulvNo, ItemIndex) = 0
                    JumpThresholdTable(CulvNo, ItemIndex) = 0
                    RoadTopWidth(CulvNo, ItemIndex) = 0
                    Scourhs(CulvNo, ItemIndex) = 0
                    ScourWs(CulvNo, ItemIndex) = 0
                    ScourLs(CulvNo, ItemIndex) = 0
                    ScourVs(CulvNo, ItemIndex) = 0
                Next
                UpdateCulvInputGrid()
                UpdateCulvOutputGrid()
                UpdateCulvList()
                PlotDirectorCulv()

                ' Paste works once: disabling the menu item and resetting CopyCulvNo to 0 means
                ' another paste needs a new Copy.
                MenuPasteCulvList.IsEnabled = False
                CopyCulvNo = 0
                INeedSaved = True
            End If
        End If


    End Sub
End Class
