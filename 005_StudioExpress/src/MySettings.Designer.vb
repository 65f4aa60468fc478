Namespace My
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.9.0.0"), _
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
     Global.System.Configuration.DefaultSettingValueAttribute("3.33")> _
    Public Property WrCSharp() As Single
        Get
            Return CType(Me("WrCSharp"), Single)
        End Get
        Set(ByVal value As Single)
            Me("WrCSharp") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("3.09")> _
    Public Property WrCBroad() As Single
        Get
            Return CType(Me("WrCBroad"), Single)
        End Get
        Set(ByVal value As Single)
            Me("WrCBroad") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("3.367")> _
    Public Property WrCCipoletti() As Single
        Get
            Return CType(Me("WrCCipoletti"), Single)
        End Get
        Set(ByVal value As Single)
            Me("WrCCipoletti") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.6")> _
    Public Property OrCo() As Single
        Get
            Return CType(Me("OrCo"), Single)
        End Get
        Set(ByVal value As Single)
            Me("OrCo") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.016")> _
    Public Property GutterNv() As Single
        Get
            Return CType(Me("GutterNv"), Single)
        End Get
        Set(ByVal value As Single)
            Me("GutterNv") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Horiz")> _
    Public Property CurbType() As String
        Get
            Return CType(Me("CurbType"), String)
        End Get
        Set(ByVal value As String)
            Me("CurbType") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.25")> _
    Public Property QIncrement() As Single
        Get
            Return CType(Me("QIncrement"), Single)
        End Get
        Set(ByVal value As Single)
            Me("QIncrement") = value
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
     Global.System.Configuration.DefaultSettingValueAttribute("10")> _
    Public Property MinTc() As Integer
        Get
            Return CType(Me("MinTc"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("MinTc") = value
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
End Class
End Namespace

Namespace My
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.StudioExpress.My.MySettings
            Get
                Return Global.StudioExpress.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
