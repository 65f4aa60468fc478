Partial Public Class WindowIDF
    Inherits System.Windows.Window

    ''' <summary>
    ''' WithEvents lets methods in this class handle these ribbon controls' events through Handles
    ''' clauses, and assigning a new instance moves those handlers to it.
    ''' </summary>
    Friend WithEvents groupSetP As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnSettingsPrecip As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents RainMap2 As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents BtnRainMapsPrecip As Microsoft.Windows.Controls.Ribbon.RibbonButton
    ''' <summary>
    ''' These fields are declared the same way, so the same rule applies.
    ''' </summary>
    Friend WithEvents groupSetS As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnSettingsStorm As Microsoft.Windows.Controls.Ribbon.RibbonButton

End Class
