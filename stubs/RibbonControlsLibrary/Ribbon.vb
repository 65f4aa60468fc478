' Stand-in for the outside assembly RibbonControlsLibrary (not served): each ribbon class
' hands on to the framework's System.Windows.Controls.Ribbon class of the same name.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.microsoft.com/winfx/2006/xaml/presentation/ribbon", "Microsoft.Windows.Controls.Ribbon")>

Namespace Microsoft.Windows.Controls.Ribbon

    Public Class Ribbon
        Inherits Global.System.Windows.Controls.Ribbon.Ribbon
    End Class

    Public Class RibbonTab
        Inherits Global.System.Windows.Controls.Ribbon.RibbonTab
    End Class

    Public Class RibbonGroup
        Inherits Global.System.Windows.Controls.Ribbon.RibbonGroup
    End Class

    Public Class RibbonButton
        Inherits Global.System.Windows.Controls.Ribbon.RibbonButton
    End Class

    Public Class RibbonToggleButton
        Inherits Global.System.Windows.Controls.Ribbon.RibbonToggleButton
    End Class

    Public Class RibbonCheckBox
        Inherits Global.System.Windows.Controls.Ribbon.RibbonCheckBox
    End Class

    Public Class RibbonRadioButton
        Inherits Global.System.Windows.Controls.Ribbon.RibbonRadioButton
    End Class

    Public Class RibbonComboBox
        Inherits Global.System.Windows.Controls.Ribbon.RibbonComboBox
    End Class

    Public Class RibbonGallery
        Inherits Global.System.Windows.Controls.Ribbon.RibbonGallery
    End Class

    Public Class RibbonGalleryCategory
        Inherits Global.System.Windows.Controls.Ribbon.RibbonGalleryCategory
    End Class

    Public Class RibbonApplicationMenu
        Inherits Global.System.Windows.Controls.Ribbon.RibbonApplicationMenu
    End Class

    Public Class RibbonApplicationMenuItem
        Inherits Global.System.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    End Class

    Public Class RibbonMenuItem
        Inherits Global.System.Windows.Controls.Ribbon.RibbonMenuItem
    End Class

    Public Class RibbonMenuButton
        Inherits Global.System.Windows.Controls.Ribbon.RibbonMenuButton
    End Class

    Public Class RibbonSplitButton
        Inherits Global.System.Windows.Controls.Ribbon.RibbonSplitButton
    End Class

    Public Class RibbonTextBox
        Inherits Global.System.Windows.Controls.Ribbon.RibbonTextBox
    End Class

    Public Class RibbonTwoLineText
        Inherits Global.System.Windows.Controls.Ribbon.RibbonTwoLineText
    End Class

    Public Class RibbonQuickAccessToolBar
        Inherits Global.System.Windows.Controls.Ribbon.RibbonQuickAccessToolBar
    End Class

    ''' <summary>A plain row of controls (the framework's ribbon has no such class).</summary>
    Public Class RibbonToolBar
        Inherits ToolBar
    End Class

End Namespace

Namespace RibbonControlsLibrary

    Public Class Ribbon
        Inherits Global.Microsoft.Windows.Controls.Ribbon.Ribbon
    End Class

    Public Class RibbonTab
        Inherits Global.Microsoft.Windows.Controls.Ribbon.RibbonTab
    End Class

    Public Class RibbonGroup
        Inherits Global.Microsoft.Windows.Controls.Ribbon.RibbonGroup
    End Class

    Public Class RibbonButton
        Inherits Global.Microsoft.Windows.Controls.Ribbon.RibbonButton
    End Class

    Public Class RibbonToggleButton
        Inherits Global.Microsoft.Windows.Controls.Ribbon.RibbonToggleButton
    End Class

    Public Class RibbonCheckBox
        Inherits Global.Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    End Class

    Public Class RibbonMenuItem
        Inherits Global.Microsoft.Windows.Controls.Ribbon.RibbonMenuItem
    End Class

    ''' <summary>A plain headed box of controls (the framework's ribbon has no such class).</summary>
    Public Class RibbonGroupBox
        Inherits GroupBox
    End Class

End Namespace

Namespace Microsoft.Windows.Controls

    Public Class ComboBoxItem
        Inherits Global.System.Windows.Controls.ComboBoxItem
    End Class

End Namespace
