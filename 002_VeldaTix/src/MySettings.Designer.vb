Option Strict On
Option Explicit On

Namespace My

<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.9.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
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
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property PrecipFilePathSetting() As String
        Get
            Return CType(Me("PrecipFilePathSetting"), String)
        End Get
        Set(ByVal value As String)
            Me("PrecipFilePathSetting") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property CustomStormFilePathSetting() As String
        Get
            Return CType(Me("CustomStormFilePathSetting"), String)
        End Get
        Set(ByVal value As String)
            Me("CustomStormFilePathSetting") = value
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
    Public Property ChartLegendOnSetting() As Boolean
        Get
            Return CType(Me("ChartLegendOnSetting"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ChartLegendOnSetting") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property ShowPlanLabelsSetting() As Boolean
        Get
            Return CType(Me("ShowPlanLabelsSetting"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShowPlanLabelsSetting") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0,0,0,0")> _
    Public Property PondWindowPosition() As Global.System.Windows.Rect
        Get
            Return CType(Me("PondWindowPosition"), Global.System.Windows.Rect)
        End Get
        Set(ByVal value As Global.System.Windows.Rect)
            Me("PondWindowPosition") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property TISetting() As Integer
        Get
            Return CType(Me("TISetting"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("TISetting") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("484")> _
    Public Property ShapeFactorSetting() As Single
        Get
            Return CType(Me("ShapeFactorSetting"), Single)
        End Get
        Set(ByVal value As Single)
            Me("ShapeFactorSetting") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.013")> _
    Public Property DefaultnValueSetting() As Single
        Get
            Return CType(Me("DefaultnValueSetting"), Single)
        End Get
        Set(ByVal value As Single)
            Me("DefaultnValueSetting") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.6")> _
    Public Property DefaultOrificeCoeffSetting() As Single
        Get
            Return CType(Me("DefaultOrificeCoeffSetting"), Single)
        End Get
        Set(ByVal value As Single)
            Me("DefaultOrificeCoeffSetting") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("3.3")> _
    Public Property DefaultWeirCoeffSetting() As Single
        Get
            Return CType(Me("DefaultWeirCoeffSetting"), Single)
        End Get
        Set(ByVal value As Single)
            Me("DefaultWeirCoeffSetting") = value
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
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property GoMetric() As Boolean
        Get
            Return CType(Me("GoMetric"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("GoMetric") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property License() As String
        Get
            Return CType(Me("License"), String)
        End Get
        Set(ByVal value As String)
            Me("License") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property SkipStep1() As Boolean
        Get
            Return CType(Me("SkipStep1"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SkipStep1") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property SnapToGrid() As Boolean
        Get
            Return CType(Me("SnapToGrid"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SnapToGrid") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1")> _
    Public Property GridSize() As Integer
        Get
            Return CType(Me("GridSize"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("GridSize") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property ShowGrid() As Boolean
        Get
            Return CType(Me("ShowGrid"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShowGrid") = value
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
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property ExpDate() As Date
        Get
            Return CType(Me("ExpDate"), Date)
        End Get
        Set(ByVal value As Date)
            Me("ExpDate") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property CriticalTimeStart() As Single
        Get
            Return CType(Me("CriticalTimeStart"), Single)
        End Get
        Set(ByVal value As Single)
            Me("CriticalTimeStart") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property CriticalTimeEnd() As Single
        Get
            Return CType(Me("CriticalTimeEnd"), Single)
        End Get
        Set(ByVal value As Single)
            Me("CriticalTimeEnd") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property Setting() As String
        Get
            Return CType(Me("Setting"), String)
        End Get
        Set(ByVal value As String)
            Me("Setting") = value
        End Set
    End Property

End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.VeldaTix.My.MySettings
            Get
                Return Global.VeldaTix.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
