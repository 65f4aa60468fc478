Partial Public Class PondDesignWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Because these fields are declared WithEvents, methods in the class can attach to each
    ''' element's events through Handles clauses.
    ''' </summary>
    Friend WithEvents Footnote As System.Windows.Controls.Label

    ''' <summary>
    ''' Each chart is declared as a group made of a save MenuItem, a C1ChartLegend and a title
    ''' TextBlock.
    ''' </summary>
    Friend WithEvents MenuSaveStgVDTChart As System.Windows.Controls.MenuItem

    Friend WithEvents StageVDTLegend As C1.WPF.C1Chart.C1ChartLegend

    Friend WithEvents StageVDTChartTitle As System.Windows.Controls.TextBlock

    Friend WithEvents MenuSaveStgVQChart As System.Windows.Controls.MenuItem

    Friend WithEvents StageVQLegend As C1.WPF.C1Chart.C1ChartLegend

    Friend WithEvents StageVQChartTitle As System.Windows.Controls.TextBlock

    Friend WithEvents SchematicHost As System.Windows.Controls.Grid

    Friend WithEvents MenuSaveSchematic As System.Windows.Controls.MenuItem

    Friend WithEvents MenuSaveDTChart As System.Windows.Controls.MenuItem

    Friend WithEvents DTChartLegend As C1.WPF.C1Chart.C1ChartLegend

    Friend WithEvents DTChartTitle As System.Windows.Controls.TextBlock

    ''' <summary>
    ''' InitializeComponent sets this to True on its first call, and later calls return at once, so
    ''' LoadComponent runs at most once per window instance.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/VeldaTix;component/pondwindow.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

End Class
