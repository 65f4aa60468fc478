' Stand-in for the outside assembly WPFTooltip (not served): a titled tooltip that an
' element takes through the attached property Tooltip, shown by WPF's own ToolTip.

Namespace WPFT128.Controls

    Public NotInheritable Class Tooltip
        Public Shared ReadOnly TooltipProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Tooltip", GetType(Object), GetType(Tooltip),
                New PropertyMetadata(Nothing, AddressOf TooltipChanged))

        Public Shared Sub SetTooltip(element As DependencyObject, value As Object)
            element.SetValue(TooltipProperty, value)
        End Sub

        Public Shared Function GetTooltip(element As DependencyObject) As Object
            Return element.GetValue(TooltipProperty)
        End Function

        Private Shared Sub TooltipChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim fe = TryCast(d, FrameworkElement)
            If fe IsNot Nothing Then fe.ToolTip = e.NewValue
        End Sub
    End Class

    ''' <summary>A tooltip's text: a bold title over one line of description.</summary>
    Public Class ToolTipContent
        Inherits StackPanel

        Private ReadOnly _title As New TextBlock With {.FontWeight = FontWeights.Bold}
        Private ReadOnly _line1 As New TextBlock

        Public Sub New()
            Children.Add(_title)
            Children.Add(_line1)
        End Sub

        Public Property Title As String
            Get
                Return _title.Text
            End Get
            Set(value As String)
                _title.Text = value
            End Set
        End Property

        Public Property Line1 As String
            Get
                Return _line1.Text
            End Get
            Set(value As String)
                _line1.Text = value
            End Set
        End Property
    End Class

End Namespace
