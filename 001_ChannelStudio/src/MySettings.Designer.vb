Option Strict On
Option Explicit On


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
     Global.System.Configuration.DefaultSettingValueAttribute("0.012")> _
    Public Property nvConc() As Single
        Get
            Return CType(Me("nvConc"), Single)
        End Get
        Set(ByVal value As Single)
            Me("nvConc") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.024")> _
    Public Property nvCorSteel() As Single
        Get
            Return CType(Me("nvCorSteel"), Single)
        End Get
        Set(ByVal value As Single)
            Me("nvCorSteel") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.031")> _
    Public Property nvCorAlum() As Single
        Get
            Return CType(Me("nvCorAlum"), Single)
        End Get
        Set(ByVal value As Single)
            Me("nvCorAlum") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.011")> _
    Public Property nvPVC() As Single
        Get
            Return CType(Me("nvPVC"), Single)
        End Get
        Set(ByVal value As Single)
            Me("nvPVC") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.012")> _
    Public Property nvHDPE() As Single
        Get
            Return CType(Me("nvHDPE"), Single)
        End Get
        Set(ByVal value As Single)
            Me("nvHDPE") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.024")> _
    Public Property nvCorPoly() As Single
        Get
            Return CType(Me("nvCorPoly"), Single)
        End Get
        Set(ByVal value As Single)
            Me("nvCorPoly") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.035")> _
    Public Property nvOpenBottom() As Single
        Get
            Return CType(Me("nvOpenBottom"), Single)
        End Get
        Set(ByVal value As Single)
            Me("nvOpenBottom") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.1")> _
    Public Property ContrCoeff() As Single
        Get
            Return CType(Me("ContrCoeff"), Single)
        End Get
        Set(ByVal value As Single)
            Me("ContrCoeff") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.3")> _
    Public Property ExpCoeff() As Single
        Get
            Return CType(Me("ExpCoeff"), Single)
        End Get
        Set(ByVal value As Single)
            Me("ExpCoeff") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1")> _
    Public Property ContrRatioCR() As Single
        Get
            Return CType(Me("ContrRatioCR"), Single)
        End Get
        Set(ByVal value As Single)
            Me("ContrRatioCR") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property ExpRatioER() As Single
        Get
            Return CType(Me("ExpRatioER"), Single)
        End Get
        Set(ByVal value As Single)
            Me("ExpRatioER") = value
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

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.ChannelStudio.My.MySettings
            Get
                Return Global.ChannelStudio.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
