Option Strict On
Option Explicit On

Namespace My


<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.9.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region

    Public Shared ReadOnly Property [Default]() As MySettings
        Get

#If _MyType = "WindowsForms" Then
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property IDFFilePathSetting() As String
        Get
            Return CType(Me("IDFFilePathSetting"), String)
        End Get
        Set(ByVal value As String)
            Me("IDFFilePathSetting") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0,0,0,0")> _
    Public Property WindowPosition() As Global.System.Windows.Rect
        Get
            Return CType(Me("WindowPosition"), Global.System.Windows.Rect)
        End Get
        Set(ByVal value As Global.System.Windows.Rect)
            Me("WindowPosition") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0,0,0,0")> _
    Public Property IDFWindowPosition() As Global.System.Windows.Rect
        Get
            Return CType(Me("IDFWindowPosition"), Global.System.Windows.Rect)
        End Get
        Set(ByVal value As Global.System.Windows.Rect)
            Me("IDFWindowPosition") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property IsReg() As Boolean
        Get
            Return CType(Me("IsReg"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("IsReg") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SettingShowLineNos() As Boolean
        Get
            Return CType(Me("SettingShowLineNos"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingShowLineNos") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SettingShowInletIds() As Boolean
        Get
            Return CType(Me("SettingShowInletIds"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingShowInletIds") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property SettingShowLineIds() As Boolean
        Get
            Return CType(Me("SettingShowLineIds"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingShowLineIds") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SettingShowGutters() As Boolean
        Get
            Return CType(Me("SettingShowGutters"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingShowGutters") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SettingShowUserLab() As Boolean
        Get
            Return CType(Me("SettingShowUserLab"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingShowUserLab") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("4")> _
    Public Property SettingMCV() As Single
        Get
            Return CType(Me("SettingMCV"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingMCV") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SettingMCVZeroOut() As Boolean
        Get
            Return CType(Me("SettingMCVZeroOut"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingMCVZeroOut") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("3")> _
    Public Property SettingVD() As Single
        Get
            Return CType(Me("SettingVD"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingVD") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("12")> _
    Public Property SettingMnPS() As Single
        Get
            Return CType(Me("SettingMnPS"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingMnPS") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("96")> _
    Public Property SettingMxPS() As Single
        Get
            Return CType(Me("SettingMxPS"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingMxPS") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SettingAlign() As Integer
        Get
            Return CType(Me("SettingAlign"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("SettingAlign") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SettingOmit21() As Boolean
        Get
            Return CType(Me("SettingOmit21"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingOmit21") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SettingOmit27() As Boolean
        Get
            Return CType(Me("SettingOmit27"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingOmit27") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property SettingOmit33() As Boolean
        Get
            Return CType(Me("SettingOmit33"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingOmit33") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.2")> _
    Public Property SettingMinSlope() As Single
        Get
            Return CType(Me("SettingMinSlope"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingMinSlope") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("10")> _
    Public Property SettingMaxSlope() As Single
        Get
            Return CType(Me("SettingMaxSlope"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingMaxSlope") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SettingElevDrop() As Single
        Get
            Return CType(Me("SettingElevDrop"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingElevDrop") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.013")> _
    Public Property SettingDPipeNv() As Single
        Get
            Return CType(Me("SettingDPipeNv"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDPipeNv") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property SettingPipeDecrease() As Boolean
        Get
            Return CType(Me("SettingPipeDecrease"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingPipeDecrease") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SettingClogCurb() As Integer
        Get
            Return CType(Me("SettingClogCurb"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("SettingClogCurb") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SettingClogGrate() As Integer
        Get
            Return CType(Me("SettingClogGrate"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("SettingClogGrate") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.016")> _
    Public Property SettingNVI() As Single
        Get
            Return CType(Me("SettingNVI"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingNVI") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.3")> _
    Public Property SettingDesignD() As Single
        Get
            Return CType(Me("SettingDesignD"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDesignD") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property SettingGoMetric() As Boolean
        Get
            Return CType(Me("SettingGoMetric"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingGoMetric") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SettingClogCurbSag() As Integer
        Get
            Return CType(Me("SettingClogCurbSag"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("SettingClogCurbSag") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SettingClogGrateSag() As Integer
        Get
            Return CType(Me("SettingClogGrateSag"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("SettingClogGrateSag") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("4")> _
    Public Property SettingDInletLen() As Single
        Get
            Return CType(Me("SettingDInletLen"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDInletLen") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("4")> _
    Public Property SettingDThroatHt() As Single
        Get
            Return CType(Me("SettingDThroatHt"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDThroatHt") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Horiz")> _
    Public Property SettingDCurbOpening() As String
        Get
            Return CType(Me("SettingDCurbOpening"), String)
        End Get
        Set(ByVal value As String)
            Me("SettingDCurbOpening") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property SettingDGrateArea() As Single
        Get
            Return CType(Me("SettingDGrateArea"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDGrateArea") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property SettingDGrateWidth() As Single
        Get
            Return CType(Me("SettingDGrateWidth"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDGrateWidth") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property SettingDGrateLength() As Single
        Get
            Return CType(Me("SettingDGrateLength"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDGrateLength") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.02")> _
    Public Property SettingDSx() As Single
        Get
            Return CType(Me("SettingDSx"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDSx") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.05")> _
    Public Property SettingDSw() As Single
        Get
            Return CType(Me("SettingDSw"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDSw") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property SettingDGutterWidth() As Single
        Get
            Return CType(Me("SettingDGutterWidth"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDGutterWidth") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SettingDDepressed() As Single
        Get
            Return CType(Me("SettingDDepressed"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDDepressed") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.013")> _
    Public Property SettingDGutterNv() As Single
        Get
            Return CType(Me("SettingDGutterNv"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDGutterNv") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Cir")> _
    Public Property SettingDStrType() As String
        Get
            Return CType(Me("SettingDStrType"), String)
        End Get
        Set(ByVal value As String)
            Me("SettingDStrType") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("4")> _
    Public Property SettingDStrLen() As Single
        Get
            Return CType(Me("SettingDStrLen"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDStrLen") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("4")> _
    Public Property SettingDStrWid() As Single
        Get
            Return CType(Me("SettingDStrWid"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingDStrWid") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SettingAddKnownQs() As Boolean
        Get
            Return CType(Me("SettingAddKnownQs"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingAddKnownQs") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property SettingUseInletCaptured() As Boolean
        Get
            Return CType(Me("SettingUseInletCaptured"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingUseInletCaptured") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property SettingSupressTc() As Boolean
        Get
            Return CType(Me("SettingSupressTc"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingSupressTc") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("5")> _
    Public Property SettingMinTc() As Integer
        Get
            Return CType(Me("SettingMinTc"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("SettingMinTc") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Depressed")> _
    Public Property SettingDBenching() As String
        Get
            Return CType(Me("SettingDBenching"), String)
        End Get
        Set(ByVal value As String)
            Me("SettingDBenching") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property SettingRtnPd() As Integer
        Get
            Return CType(Me("SettingRtnPd"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("SettingRtnPd") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MrfFilePath0() As String
        Get
            Return CType(Me("MrfFilePath0"), String)
        End Get
        Set(ByVal value As String)
            Me("MrfFilePath0") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MrfFilePath1() As String
        Get
            Return CType(Me("MrfFilePath1"), String)
        End Get
        Set(ByVal value As String)
            Me("MrfFilePath1") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MrfFilePath2() As String
        Get
            Return CType(Me("MrfFilePath2"), String)
        End Get
        Set(ByVal value As String)
            Me("MrfFilePath2") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MrfFilePath3() As String
        Get
            Return CType(Me("MrfFilePath3"), String)
        End Get
        Set(ByVal value As String)
            Me("MrfFilePath3") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MrfFilePath4() As String
        Get
            Return CType(Me("MrfFilePath4"), String)
        End Get
        Set(ByVal value As String)
            Me("MrfFilePath4") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property TrialUses() As Integer
        Get
            Return CType(Me("TrialUses"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("TrialUses") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property SettingSuppressJLoss() As Boolean
        Get
            Return CType(Me("SettingSuppressJLoss"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingSuppressJLoss") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property SettingPipeColor() As Integer
        Get
            Return CType(Me("SettingPipeColor"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("SettingPipeColor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property SettingCustomReport1() As String
        Get
            Return CType(Me("SettingCustomReport1"), String)
        End Get
        Set(ByVal value As String)
            Me("SettingCustomReport1") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property SettingCustomReport2() As String
        Get
            Return CType(Me("SettingCustomReport2"), String)
        End Get
        Set(ByVal value As String)
            Me("SettingCustomReport2") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property NotifyVelocity() As Boolean
        Get
            Return CType(Me("NotifyVelocity"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("NotifyVelocity") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property NotifyCap() As Boolean
        Get
            Return CType(Me("NotifyCap"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("NotifyCap") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property NotifySlope() As Boolean
        Get
            Return CType(Me("NotifySlope"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("NotifySlope") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SettingInletControl() As Boolean
        Get
            Return CType(Me("SettingInletControl"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SettingInletControl") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property UseLargeCursor() As Boolean
        Get
            Return CType(Me("UseLargeCursor"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("UseLargeCursor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property AASHTO() As Boolean
        Get
            Return CType(Me("AASHTO"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AASHTO") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SuperCrit() As Boolean
        Get
            Return CType(Me("SuperCrit"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SuperCrit") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property SerialNumber() As String
        Get
            Return CType(Me("SerialNumber"), String)
        End Get
        Set(ByVal value As String)
            Me("SerialNumber") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("10")> _
    Public Property SettingVDMax() As Single
        Get
            Return CType(Me("SettingVDMax"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingVDMax") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property NotifySpread() As Boolean
        Get
            Return CType(Me("NotifySpread"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("NotifySpread") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("12")> _
    Public Property SettingMaxSpread() As Single
        Get
            Return CType(Me("SettingMaxSpread"), Single)
        End Get
        Set(ByVal value As Single)
            Me("SettingMaxSpread") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property ExpDate() As Date
        Get
            Return CType(Me("ExpDate"), Date)
        End Get
        Set(ByVal value As Date)
            Me("ExpDate") = value
        End Set
    End Property
End Class
End Namespace

Namespace My
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.StormwaterStudio.My.MySettings
            Get
                Return Global.StormwaterStudio.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
