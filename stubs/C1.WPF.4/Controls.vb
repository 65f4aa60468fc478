' Stand-in for the outside assembly C1.WPF.4 (not served): the few general controls that
' the views name, each handing on to the WPF control of the same kind.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml", "C1.WPF")>

Namespace C1.WPF

    ''' <summary>Gives an element a tooltip through the attached property ToolTip.</summary>
    Public NotInheritable Class C1ToolTip
        Public Shared ReadOnly ToolTipProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ToolTip", GetType(Object), GetType(C1ToolTip),
                New PropertyMetadata(Nothing, AddressOf ToolTipChanged))

        Public Shared Sub SetToolTip(element As DependencyObject, value As Object)
            element.SetValue(ToolTipProperty, value)
        End Sub

        Public Shared Function GetToolTip(element As DependencyObject) As Object
            Return element.GetValue(ToolTipProperty)
        End Function

        Private Shared Sub ToolTipChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim fe = TryCast(d, FrameworkElement)
            If fe IsNot Nothing Then fe.ToolTip = e.NewValue
        End Sub
    End Class

    Public Class C1MenuItem
        Inherits MenuItem
    End Class

    Public Class C1ContextMenu
        Inherits ContextMenu
    End Class

    Public Class C1Expander
        Inherits Expander

        Public Property HeaderBackground As Brush
        Public Property HeaderBorderBrush As Brush
    End Class

End Namespace
