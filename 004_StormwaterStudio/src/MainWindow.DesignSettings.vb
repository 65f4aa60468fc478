Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

#Region "Ribbon Components"

    ''' <summary>
    ''' Lists the choices in a design gallery and selects the current value, which is added when the
    ''' list does not hold it.
    ''' </summary>
    Private Sub SetGallery(GC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory, G As Microsoft.Windows.Controls.Ribbon.RibbonGallery, Items As String, Current As String)
        ' Clearing first lets each call, such as a second call after the units change, replace the
        ' list instead of adding to it. Items is split on commas, so "0.6,0.75" gives two entries,
        ' and no entry can contain a comma.
        GC.Items.Clear()
        For Each s As String In Items.Split(","c)
            GC.Items.Add(s)
        Next
        ' Matching is by string value, so the current value is passed as CStr formats it. A value
        ' that is not in the list, such as a minimum size of 20 against the English list, is
        ' appended last so it can still be shown as selected.
        If Not GC.Items.Contains(Current) Then GC.Items.Add(Current)
        ' The items are the plain strings added above, so selecting by Current finds the entry
        ' that was either listed or just appended.
        G.SelectedItem = Current
    End Sub

    ' Saved design settings to the design globals, then onto the ribbon.
    Private Sub GetPipeDesignSettings()
        ' All sixteen globals are loaded before ShowPipeDesignSettings reads them on the last
        ' line, so that call must stay last.
        MCV = My.Settings.SettingMCV
        MCVZeroOut = My.Settings.SettingMCVZeroOut
        VD = My.Settings.SettingVD
        VDMax = My.Settings.SettingVDMax
        MnPS = My.Settings.SettingMnPS
        MxPS = My.Settings.SettingMxPS
        Align = My.Settings.SettingAlign
        Omit21 = My.Settings.SettingOmit21
        Omit27 = My.Settings.SettingOmit27
        Omit33 = My.Settings.SettingOmit33
        MinSlope = My.Settings.SettingMinSlope
        MaxSlope = My.Settings.SettingMaxSlope
        ElevDrop = My.Settings.SettingElevDrop
        DPipeNv = My.Settings.SettingDPipeNv
        DBenching = My.Settings.SettingDBenching
        PipeDecrease = My.Settings.SettingPipeDecrease
        ' The lists shown depend on GoMetric, so GoMetric must already be set for the project's
        ' units when this runs.
        ShowPipeDesignSettings()
    End Sub

    ''' <summary>
    ''' Loads the settings in the same order as the pipe loader: globals first, then the inlet
    ''' galleries that read them.
    ''' </summary>
    Private Sub GetInletDesignSettings()
        ClogCurb = My.Settings.SettingClogCurb
        ClogGrate = My.Settings.SettingClogGrate
        ClogCurbSag = My.Settings.SettingClogCurbSag
        ClogGrateSag = My.Settings.SettingClogGrateSag
        NVI = My.Settings.SettingNVI
        DesignD = My.Settings.SettingDesignD
        MaxSpread = My.Settings.SettingMaxSpread
        MinTc = My.Settings.SettingMinTc
        ShowInletDesignSettings()
    End Sub

    ' The inlet dimensions that new inlets start with (edited in the InletDefaults dialog).
    Private Sub GetDefaultInletSettings()
        ' Only globals are set here; unlike the other loaders, no ribbon control is refreshed
        ' afterwards.
        DInletLength = My.Settings.SettingDInletLen
        DThroatHt = My.Settings.SettingDThroatHt
        DCurbOpening = My.Settings.SettingDCurbOpening
        DGrateArea = My.Settings.SettingDGrateArea
        DGrateWidth = My.Settings.SettingDGrateWidth
        DGrateLength = My.Settings.SettingDGrateLength
        DefaultSx = My.Settings.SettingDSx
        DefaultSw = My.Settings.SettingDSw
        DGutterWidth = My.Settings.SettingDGutterWidth
        DDepressed = My.Settings.SettingDDepressed
        DGutterNv = My.Settings.SettingDGutterNv
        DStrType = My.Settings.SettingDStrType
        DStrLen = My.Settings.SettingDStrLen
        DStrWid = My.Settings.SettingDStrWid
    End Sub

    ''' <summary>
    ''' The eight calculation options are read into globals first, then copied onto their check
    ''' boxes and radios.
    ''' </summary>
    Private Sub GetCalcOptionSettings()
        AddKnownQs = My.Settings.SettingAddKnownQs
        UseInletCaptured = My.Settings.SettingUseInletCaptured
        SupressTc = My.Settings.SettingSupressTc
        SuppressJL = My.Settings.SettingSuppressJLoss
        UseAASHTO = My.Settings.AASHTO
        ComputeSuper = My.Settings.SuperCrit
        ICCheck = My.Settings.SettingInletControl
        RtnP = My.Settings.SettingRtnPd
        AccumKnownQsChk.IsChecked = AddKnownQs
        UseInletCapCkh.IsChecked = UseInletCaptured
        SuppressPipeTimeCkh.IsChecked = SupressTc
        ChkInletControl.IsChecked = ICCheck
        ChkSuperCrit.IsChecked = ComputeSuper
        NotifyCap.IsChecked = My.Settings.NotifyCap
        NotifySlope.IsChecked = My.Settings.NotifySlope
        NotifyVD.IsChecked = My.Settings.NotifyVelocity
        NotifySpread.IsChecked = My.Settings.NotifySpread
        RadSuppressJL.IsChecked = SuppressJL
        ' SuppressJL takes precedence over AASHTO, so exactly one radio is checked. For example,
        ' SuppressJL True with AASHTO True checks only RadSuppressJL, and both False checks
        ' Hec22Radio.
        RadAASHTO.IsChecked = UseAASHTO And Not SuppressJL
        Hec22Radio.IsChecked = Not UseAASHTO And Not SuppressJL
        ' The separator follows UseAASHTO alone, even when jump losses are suppressed. The HGL
        ' AASHTO results button copies its visibility.
        SepAASHTO.Visibility = If(UseAASHTO, Visibility.Visible, Visibility.Collapsed)
        BtnResultsHGLAASHTO.Visibility = SepAASHTO.Visibility
        ' RtnP is loaded above, before this runs.
        SetReturnPdComboBox()
    End Sub

    ''' <summary>
    ''' The metric lists are in millimetres and metres, the English ones in inches and feet, so the
    ''' stored values must already be in the matching units. Otherwise SetGallery appends each one
    ''' as an extra entry.
    ''' </summary>
    Private Sub ShowPipeDesignSettings()
        If GoMetric Then
            SetGallery(MinPipeSizeGC, MinPipeSizeG, "300,375,450,525,600,675,750,825,900,1050,1200,1350,1500,1800,2100,2400", CStr(MnPS))
            SetGallery(MaxPipeSizeGC, MaxPipeSizeG, "600,900,1200,1500,1800,2100,2400,2700,3000", CStr(MxPS))
            SetGallery(DesignVelGC, DesignVelG, "0.6,0.75,0.9,1,1.2,1.5", CStr(VD))
            SetGallery(DesignVelMaxGC, DesignVelMaxG, "2.5,3,3.5,4.5,6", CStr(VDMax))
            SetGallery(MinCoverGC, MinCoverG, "0.3,0.45,0.6,0.75,0.9,1,1.2,1.5,1.8", CStr(MCV))
            SetGallery(MLDropGC, MLDropG, "0,0.015,0.03,0.06,0.1,0.15", CStr(ElevDrop))
        Else
            SetGallery(MinPipeSizeGC, MinPipeSizeG, "12,15,18,21,24,27,30,33,36,42,48,54,60,66,72,84,96", CStr(MnPS))
            SetGallery(MaxPipeSizeGC, MaxPipeSizeG, "24,36,48,60,72,84,96,108,120", CStr(MxPS))
            SetGallery(DesignVelGC, DesignVelG, "2,2.5,3,3.5,4,5", CStr(VD))
            SetGallery(DesignVelMaxGC, DesignVelMaxG, "8,10,12,15,20", CStr(VDMax))
            SetGallery(MinCoverGC, MinCoverG, "1,1.5,2,2.5,3,3.5,4,5,6", CStr(MCV))
            SetGallery(MLDropGC, MLDropG, "0,0.05,0.1,0.2,0.3,0.5", CStr(ElevDrop))
        End If
        ' Slope, Manning's n and benching lists do not depend on units, so one list serves both
        ' systems.
        SetGallery(MinSlopeGC, MinSlopeG, "0.1,0.2,0.3,0.4,0.5,1", CStr(MinSlope))
        SetGallery(MaxSlopeGC, MaxSlopeG, "5,10,15,20,25", CStr(MaxSlope))
        SetGallery(DefaultNvGalleryCategory, DefaultNvGallery, "0.011,0.012,0.013,0.015,0.022,0.024", CStr(DPipeNv))
        ' DBenching is already a string, so it is passed without CStr.
        SetGallery(DfBenchGC, DfBenchG, "Depressed,Flat,Half Benched,Full Benched,Improved", DBenching)
        MinCoverZeroChk.IsChecked = MCVZeroOut
        PipeDecreaseChk.IsChecked = PipeDecrease
        Omit21Chk.IsChecked = Omit21
        Omit27Chk.IsChecked = Omit27
        Omit33Chk.IsChecked = Omit33
        ' Align 0 checks the crowns radio and 1 the inverts radio; any other value leaves both
        ' unchecked.
        MatchCrownsRad.IsChecked = (Align = 0)
        MatchInvRad.IsChecked = (Align = 1)
    End Sub

    Private Sub ShowInletDesignSettings()
        Dim Clogs As String = "0,10,20,25,30,40,50"
        SetGallery(ClogCurbGC, ClogCurbG, Clogs, CStr(ClogCurb))
        SetGallery(ClogGrateGC, ClogGrateG, Clogs, CStr(ClogGrate))
        SetGallery(ClogCurbSagGC, ClogCurbSagG, Clogs, CStr(ClogCurbSag))
        SetGallery(ClogGrateSagGC, ClogGrateSagG, Clogs, CStr(ClogGrateSag))
        SetGallery(InletNvGalleryCategory, InletNvGallery, "0.012,0.013,0.015,0.016,0.02", CStr(NVI))
        If GoMetric Then
            SetGallery(GutterDepthGalleryCategory, GDDepthG, "0.05,0.075,0.1,0.125,0.15", CStr(DesignD))
            SetGallery(SpreadMaxGC, SpreadMaxG, "2,2.5,3,3.6,4.5,6", CStr(MaxSpread))
        Else
            SetGallery(GutterDepthGalleryCategory, GDDepthG, "0.2,0.25,0.3,0.35,0.4,0.5", CStr(DesignD))
            SetGallery(SpreadMaxGC, SpreadMaxG, "6,8,10,12,15,20", CStr(MaxSpread))
        End If
        SetGallery(MinTcGC, MinTcG, "0,5,10,15", CStr(MinTc))
    End Sub

    ' Design defaults of the units in use (the English ones are the settings' defaults).
    Private Sub ResetPipeDesignSettings()
        ' Only the unit-dependent values differ by GoMetric; everything below is shared. Nothing
        ' is written to My.Settings, so the saved settings keep their old values.
        If GoMetric Then
            MCV = 1.2F : VD = 0.9F : VDMax = 3.0F : MnPS = 300 : MxPS = 2400 : ElevDrop = 0
        Else
            MCV = 4 : VD = 3 : VDMax = 10 : MnPS = 12 : MxPS = 96 : ElevDrop = 0
        End If
        MCVZeroOut = True
        Align = 0
        Omit21 = True
        Omit27 = True
        Omit33 = False
        MinSlope = 0.2F
        MaxSlope = 10
        DPipeNv = 0.013F
        DBenching = "Depressed"
        PipeDecrease = False
        ' The ribbon is refreshed from the new globals; the caller marks the results stale.
        ShowPipeDesignSettings()
    End Sub

    ''' <summary>
    ''' Clogging is reset to zero percent for all four inlet cases, on grade and in sag.
    ''' </summary>
    Private Sub ResetInletSettings()
        ClogCurb = 0
        ClogGrate = 0
        ClogCurbSag = 0
        ClogGrateSag = 0
        NVI = 0.016F
        ' Gutter depth and spread are unit-dependent, e.g. 0.3 ft and 12 ft in English units.
        If GoMetric Then
            DesignD = 0.1F : MaxSpread = 3.6F
        Else
            DesignD = 0.3F : MaxSpread = 12
        End If
        MinTc = 5
        ShowInletDesignSettings()
    End Sub

    ' Unit captions of the design combos.
    Private Sub SetUnitsLabels()
        ' UnitIn, UnitVel and UnitFeet must hold the current units' captions before this runs.
        MinPipeSizecmb.Label = "Min Size (" & UnitIn & ")"
        MaxPipeSizecmb.Label = "Max Size (" & UnitIn & ")"
        DesignVelcmb.Label = "Min Velocity (" & UnitVel & ")"
        DesignVelMaxcmb.Label = "Max Velocity (" & UnitVel & ")"
        MinCovercmb.Label = "Min Cover (" & UnitFeet & ")"
        MLDropcmb.Label = "Drop at Junctions (" & UnitFeet & ")"
        GDDepthcmb.Label = "Gutter Depth (" & UnitFeet & ")"
        SpreadMaxcmb.Label = "Max Spread (" & UnitFeet & ")"
        ' The omitted sizes are named in the active units, e.g. 21 in is shown as 525 mm.
        Omit21Chk.Label = "Omit " & If(GoMetric, "525 mm", "21 in")
        Omit27Chk.Label = "Omit " & If(GoMetric, "675 mm", "27 in")
        Omit33Chk.Label = "Omit " & If(GoMetric, "825 mm", "33 in")
    End Sub

    ' The return period chosen on the ribbon ("None" gives 0).
    Private Sub GetRtnP()
        ' Val reads the leading number of the item, e.g. "25" gives 25, and CInt makes it a whole
        ' number.
        RtnP = CInt(Val(ReturnPeriodGallery.SelectedItem))
    End Sub

    ' The design combos and checks write the design globals that the compute reads.
    Private Sub DesignSetting_Changed(sender As Object, e As EventArgs) Handles MinPipeSizecmb.DropDownClosed, MaxPipeSizecmb.DropDownClosed,
        DesignVelcmb.DropDownClosed, DesignVelMaxcmb.DropDownClosed, MinSlopecmb.DropDownClosed, MaxSlopecmb.DropDownClosed, MinCovercmb.DropDownClosed,
        MLDropcmb.DropDownClosed, DfBenchcmb.DropDownClosed, ClogCurbcmb.DropDownClosed, ClogGratecmb.DropDownClosed, ClogCurbSagcmb.DropDownClosed,
        ClogGrateSagcmb.DropDownClosed, GDDepthcmb.DropDownClosed, SpreadMaxcmb.DropDownClosed, MinTccmb.DropDownClosed,
        MinCoverZeroChk.Click, PipeDecreaseChk.Click, Omit21Chk.Click, Omit27Chk.Click, Omit33Chk.Click, MatchCrownsRad.Checked, MatchInvRad.Checked,
        AccumKnownQsChk.Click, UseInletCapCkh.Click, SuppressPipeTimeCkh.Click, ChkInletControl.Click, ChkSuperCrit.Click, ResetInvChk.Click
        ' Every handled event re-reads all the design controls, not only the sender, so one change
        ' re-syncs every global. A gallery with no selection leaves its global as it was.
        If MinPipeSizeG.SelectedItem IsNot Nothing Then MnPS = Val(MinPipeSizeG.SelectedItem)
        If MaxPipeSizeG.SelectedItem IsNot Nothing Then MxPS = Val(MaxPipeSizeG.SelectedItem)
        If DesignVelG.SelectedItem IsNot Nothing Then VD = Val(DesignVelG.SelectedItem)
        If DesignVelMaxG.SelectedItem IsNot Nothing Then VDMax = Val(DesignVelMaxG.SelectedItem)
        If MinSlopeG.SelectedItem IsNot Nothing Then MinSlope = Val(MinSlopeG.SelectedItem)
        If MaxSlopeG.SelectedItem IsNot Nothing Then MaxSlope = Val(MaxSlopeG.SelectedItem)
        If MinCoverG.SelectedItem IsNot Nothing Then MCV = Val(MinCoverG.SelectedItem)
        If MLDropG.SelectedItem IsNot Nothing Then ElevDrop = Val(MLDropG.SelectedItem)
        If DefaultNvGallery.SelectedItem IsNot Nothing Then DPipeNv = Val(DefaultNvGallery.SelectedItem)
        If DfBenchG.SelectedItem IsNot Nothing Then DBenching = DfBenchG.SelectedItem.ToString
        ' Clogging percentages and minimum Tc are stored as integers, e.g. "25" becomes 25.
        If ClogCurbG.SelectedItem IsNot Nothing Then ClogCurb = CInt(Val(ClogCurbG.SelectedItem))
        If ClogGrateG.SelectedItem IsNot Nothing Then ClogGrate = CInt(Val(ClogGrateG.SelectedItem))
        If ClogCurbSagG.SelectedItem IsNot Nothing Then ClogCurbSag = CInt(Val(ClogCurbSagG.SelectedItem))
        If ClogGrateSagG.SelectedItem IsNot Nothing Then ClogGrateSag = CInt(Val(ClogGrateSagG.SelectedItem))
        If InletNvGallery.SelectedItem IsNot Nothing Then NVI = Val(InletNvGallery.SelectedItem)
        If GDDepthG.SelectedItem IsNot Nothing Then DesignD = Val(GDDepthG.SelectedItem)
        If SpreadMaxG.SelectedItem IsNot Nothing Then MaxSpread = Val(SpreadMaxG.SelectedItem)
        If MinTcG.SelectedItem IsNot Nothing Then MinTc = CInt(Val(MinTcG.SelectedItem))
        ' Check box states are copied unconditionally, unlike the galleries, which are skipped
        ' when nothing is selected.
        MCVZeroOut = MinCoverZeroChk.IsChecked
        PipeDecrease = PipeDecreaseChk.IsChecked
        Omit21 = Omit21Chk.IsChecked
        Omit27 = Omit27Chk.IsChecked
        Omit33 = Omit33Chk.IsChecked
        ' Only the inverts radio is read: checked gives 1, anything else gives 0.
        Align = If(MatchInvRad.IsChecked, 1, 0)
        AddKnownQs = AccumKnownQsChk.IsChecked
        UseInletCaptured = UseInletCapCkh.IsChecked
        SupressTc = SuppressPipeTimeCkh.IsChecked
        ICCheck = ChkInletControl.IsChecked
        ComputeSuper = ChkSuperCrit.IsChecked
        ' The hold-outfall option is usable only while ResetInvChk is checked; its own check state
        ' is not changed here.
        HoldOutfallInvChk.IsEnabled = ResetInvChk.IsChecked
        ' Any design change makes the previous results stale.
        ResultsAreCurrent = False
    End Sub

    ' The plan marks the lines that break the checked design limits.
    Private Sub Notify_Click(sender As Object, e As RoutedEventArgs) Handles NotifyVD.Click, NotifyCap.Click, NotifySlope.Click, NotifySpread.Click
        ' The redraw happens only while the plan tab is shown; otherwise the click changes nothing
        ' here.
        If PlanTab.IsSelected Then RefreshPlan()
    End Sub

    Private Sub DefaultNvComboBox_DropDownClosed(sender As Object, e As EventArgs) Handles DefaultNvComboBox.DropDownClosed, InletNvComboBox.DropDownClosed
        ' These two combos are not in DesignSetting_Changed's Handles list, so they are routed
        ' through it. It re-reads every gallery, including both n galleries.
        DesignSetting_Changed(sender, e)
    End Sub

    Private Sub ReturnPeriodComboBox_DropDownClosed(sender As Object, e As EventArgs) Handles ReturnPeriodComboBox.DropDownClosed
        ' RtnP is updated before Initialize runs.
        GetRtnP()
        ResultsAreCurrent = False
        Initialize()
    End Sub

    Private Sub BtnResetPipeSettings_Click(sender As Object, e As RoutedEventArgs) Handles BtnResetPipeSettings.Click
        ' ResetPipeDesignSettings does not clear ResultsAreCurrent, so this handler does.
        ResetPipeDesignSettings()
        ResultsAreCurrent = False
    End Sub

    Private Sub BtnResetInletSettings_Click(sender As Object, e As RoutedEventArgs) Handles BtnResetInletSettings.Click
        ' The reset changes only globals and the ribbon, so the results are marked stale here as
        ' well.
        ResetInletSettings()
        ResultsAreCurrent = False
    End Sub

    Private Sub BtnInletDefaults_Click(sender As Object, e As RoutedEventArgs) Handles BtnInletDefaults.Click
        ' ShowDialog blocks until the dialog closes. Nothing is reloaded into the default inlet
        ' globals afterwards.
        Dim Defaults As New InletDefaults
        Defaults.Owner = Me
        Defaults.ShowDialog()
    End Sub

#End Region
End Class
