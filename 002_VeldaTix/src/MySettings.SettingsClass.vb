<Global.System.Runtime.CompilerServices.CompilerGenerated(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.1.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
	Inherits Global.System.Configuration.ApplicationSettingsBase
	
	''' <summary>
	''' Holds the one shared instance for the whole application, created when the class is first
	''' used. Synchronized wraps it so that reads and writes through the indexer are serialized
	''' across threads. Any change lives only in memory on this instance until Save is called on it.
	''' </summary>
	Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
	
	''' <summary>
	''' Hands every caller the same object, so a value set in one place is seen everywhere that goes
	''' through Default.
	''' </summary>
	Public Shared ReadOnly Property [Default]() As MySettings
		Get
			Return defaultInstance
		End Get
	End Property
	
	''' <summary>
	''' User-scoped settings keep a separate, writable value for each user. The empty default is
	''' what the getter returns until a value has been stored or loaded.
	''' </summary>
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("")>  _
	Public Property IDFFilePathSetting() As String
		Get
			' The indexer looks the value up by its key string, which must match the property name
			' exactly. A mismatched key makes the lookup throw rather than return a default.
			Return CType(Me("IDFFilePathSetting"),String)
		End Get
		Set
			' Writing through the indexer raises the base class's PropertyChanged notification and
			' marks the value for the next save.
			Me("IDFFilePathSetting") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("")>  _
	Public Property PrecipFilePathSetting() As String
		Get
			Return CType(Me("PrecipFilePathSetting"),String)
		End Get
		Set
			Me("PrecipFilePathSetting") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("")>  _
	Public Property CustomStormFilePathSetting() As String
		Get
			' Reading and writing go through the string key, so renaming this property means
			' renaming the key in both accessors as well.
			Return CType(Me("CustomStormFilePathSetting"),String)
		End Get
		Set
			Me("CustomStormFilePathSetting") = value
		End Set
	End Property
	
	''' <summary>
	''' The default string is converted to a Rect by the type's converter, giving X 0, Y 0, Width 0
	''' and Height 0 until a position is saved.
	''' </summary>
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("0,0,0,0")>  _
	Public Property WindowPosition() As Global.System.Windows.Rect
		Get
			' The cast unboxes the stored Rect, so callers get a copy. Changing its fields changes
			' nothing until the whole value is assigned back.
			Return CType(Me("WindowPosition"),Global.System.Windows.Rect)
		End Get
		Set
			Me("WindowPosition") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("0,0,0,0")>  _
	Public Property IDFWindowPosition() As Global.System.Windows.Rect
		Get
			Return CType(Me("IDFWindowPosition"),Global.System.Windows.Rect)
		End Get
		Set
			Me("IDFWindowPosition") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
	Public Property ChartLegendOnSetting() As Boolean
		Get
			' The default text "False" is converted to a Boolean when the setting is first read,
			' so the property starts as False.
			Return CType(Me("ChartLegendOnSetting"),Boolean)
		End Get
		Set
			Me("ChartLegendOnSetting") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
	Public Property ShowPlanLabelsSetting() As Boolean
		Get
			' Starts as True, the opposite of the legend setting above.
			Return CType(Me("ShowPlanLabelsSetting"),Boolean)
		End Get
		Set
			Me("ShowPlanLabelsSetting") = value
		End Set
	End Property
	
	''' <summary>
	''' Same zero-size default as the other window positions. Each window keeps its own key, so none
	''' overwrites another.
	''' </summary>
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("0,0,0,0")>  _
	Public Property PondWindowPosition() As Global.System.Windows.Rect
		Get
			Return CType(Me("PondWindowPosition"),Global.System.Windows.Rect)
		End Get
		Set
			Me("PondWindowPosition") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
	Public Property TISetting() As Integer
		Get
			' The default text "2" is converted to an Integer, so the first read returns 2 before
			' anything is stored.
			Return CType(Me("TISetting"),Integer)
		End Get
		Set
			Me("TISetting") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("484")>  _
	Public Property ShapeFactorSetting() As Single
		Get
			' Stored as Single, with the default text "484" converted to 484.0 on first read.
			Return CType(Me("ShapeFactorSetting"),Single)
		End Get
		Set
			Me("ShapeFactorSetting") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("0.013")>  _
	Public Property DefaultnValueSetting() As Single
		Get
			' The default text "0.013" becomes a Single. That type holds about seven significant
			' digits, so the value compares equal to 0.013F, not to the Double 0.013.
			Return CType(Me("DefaultnValueSetting"),Single)
		End Get
		Set
			Me("DefaultnValueSetting") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("0.6")>  _
	Public Property DefaultOrificeCoeffSetting() As Single
		Get
			' Starts at 0.6 as a Single. Callers that combine it with Doubles widen it, which can
			' show small binary rounding digits.
			Return CType(Me("DefaultOrificeCoeffSetting"),Single)
		End Get
		Set
			Me("DefaultOrificeCoeffSetting") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("3.3")>  _
	Public Property DefaultWeirCoeffSetting() As Single
		Get
			' Starts at 3.3 as a Single, converted from its default text the same way as the other
			' coefficients.
			Return CType(Me("DefaultWeirCoeffSetting"),Single)
		End Get
		Set
			Me("DefaultWeirCoeffSetting") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
	Public Property IsReg() As Boolean
		Get
			' Starts as False. Like every setting here, a new value is kept for later sessions
			' only once Save runs.
			Return CType(Me("IsReg"),Boolean)
		End Get
		Set
			Me("IsReg") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("")>  _
	Public Property MrfFilePath0() As String
		Get
			' The five numbered path slots, 0 through 4, are separate string settings with
			' separate keys. Supporting more slots needs a new property and key, since nothing
			' here indexes them as a list.
			Return CType(Me("MrfFilePath0"),String)
		End Get
		Set
			Me("MrfFilePath0") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("")>  _
	Public Property MrfFilePath1() As String
		Get
			' Each slot is read and written on its own, so moving a path between slots takes one
			' assignment per slot involved.
			Return CType(Me("MrfFilePath1"),String)
		End Get
		Set
			Me("MrfFilePath1") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("")>  _
	Public Property MrfFilePath2() As String
		Get
			Return CType(Me("MrfFilePath2"),String)
		End Get
		Set
			Me("MrfFilePath2") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("")>  _
	Public Property MrfFilePath3() As String
		Get
			Return CType(Me("MrfFilePath3"),String)
		End Get
		Set
			Me("MrfFilePath3") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("")>  _
	Public Property MrfFilePath4() As String
		Get
			Return CType(Me("MrfFilePath4"),String)
		End Get
		Set
			Me("MrfFilePath4") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
	Public Property GoMetric() As Boolean
		Get
			' Starts as False until a value is stored for the current user.
			Return CType(Me("GoMetric"),Boolean)
		End Get
		Set
			Me("GoMetric") = value
		End Set
	End Property
	
	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("")>  _
	Public Property License() As String
		Get
			' A plain user-scoped string, returned as stored with no checking or conversion beyond
			' the cast.
			Return CType(Me("License"),String)
		End Get
		Set
			' The assignment takes effect only in memory until Save is called on the shared
			' instance.
			Me("License") = value
		End Set
	End Property
End Class
