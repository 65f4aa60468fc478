' Stand-in for the outside assembly RibbonControlsLibrary (not served): each ribbon class
' hands on to the framework's System.Windows.Controls.Ribbon class of the same name.
Imports System.Windows.Controls.Ribbon
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.microsoft.com/winfx/2006/xaml/presentation/ribbon", "Microsoft.Windows.Controls.Ribbon")>

Namespace Microsoft.Windows.Controls.Ribbon

    Public Class Ribbon
        Inherits Global.System.Windows.Controls.Ribbon.Ribbon

        ''' <summary>False keeps the ribbon from being minimized.</summary>
        Public Property CanMinimize As Boolean = True

        Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            If e.Property Is IsMinimizedProperty AndAlso IsMinimized AndAlso Not CanMinimize Then IsMinimized = False
        End Sub

        ''' <summary>The ribbon's tabs: its items.</summary>
        Public ReadOnly Property Tabs As ItemCollection
            Get
                Return Items
            End Get
        End Property
    End Class

    Public Class RibbonTab
        Inherits Global.System.Windows.Controls.Ribbon.RibbonTab
    End Class

    Public Class RibbonGroup
        Inherits Global.System.Windows.Controls.Ribbon.RibbonGroup
    End Class

    Public Class RibbonButton
        Inherits Global.System.Windows.Controls.Ribbon.RibbonButton

        ''' <summary>
        ''' The button's size as the views write it ("Large", "Middle", "Small", or a list whose
        ''' first entry counts), handed on to the framework's ControlSizeDefinition.
        ''' </summary>
        Public Property SizeDefinition As String
            Get
                Return _sizeDefinition
            End Get
            Set(value As String)
                _sizeDefinition = value
                Dim size = If(value, "").Split(","c)(0).Trim()
                ControlSizeDefinition = New RibbonControlSizeDefinition With {
                    .ImageSize = If(size = "Large", RibbonImageSize.Large, RibbonImageSize.Small),
                    .IsLabelVisible = size <> "Small"}
            End Set
        End Property
        Private _sizeDefinition As String

        ''' <summary>Whether the user may add the control to the quick access toolbar.</summary>
        Public Property CanAddToQuickAccessToolBar As Boolean
            Get
                Return CanAddToQuickAccessToolBarDirectly
            End Get
            Set(value As Boolean)
                CanAddToQuickAccessToolBarDirectly = value
            End Set
        End Property
    End Class

    Public Class RibbonToggleButton
        Inherits Global.System.Windows.Controls.Ribbon.RibbonToggleButton
    End Class

    Public Class RibbonCheckBox
        Inherits Global.System.Windows.Controls.Ribbon.RibbonCheckBox

        ''' <summary>Whether the user may add the control to the quick access toolbar.</summary>
        Public Property CanAddToQuickAccessToolBar As Boolean
            Get
                Return CanAddToQuickAccessToolBarDirectly
            End Get
            Set(value As Boolean)
                CanAddToQuickAccessToolBarDirectly = value
            End Set
        End Property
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

        ''' <summary>
        ''' The application menu is a menu button (the programs cast Ribbon.ApplicationMenu to
        ''' RibbonMenuButton to close it): the result's IsDropDownOpen is bound to the menu's.
        ''' </summary>
        Public Shared Narrowing Operator CType(menu As Global.System.Windows.Controls.Ribbon.RibbonApplicationMenu) As RibbonMenuButton
            Dim button As New RibbonMenuButton
            BindingOperations.SetBinding(button, IsDropDownOpenProperty,
                New Binding("IsDropDownOpen") With {.Source = menu, .Mode = BindingMode.TwoWay})
            Return button
        End Operator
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
