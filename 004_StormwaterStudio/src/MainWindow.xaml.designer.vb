Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents OrderImage As System.Windows.Controls.Image

    Friend WithEvents LinesInputGrid As C1.WPF.FlexGrid.C1FlexGrid

    Friend WithEvents LineHelp As System.Windows.Controls.Canvas

    Friend WithEvents CircularSection As System.Windows.Controls.Image

    Friend WithEvents RectSection As System.Windows.Controls.Image

    Friend WithEvents EllipSection As System.Windows.Controls.Image

    Friend WithEvents ArchSection As System.Windows.Controls.Image

    Friend WithEvents ChannelSection As System.Windows.Controls.Image

    Friend WithEvents TwCirSection As System.Windows.Controls.Image

    Friend WithEvents TwEllSection As System.Windows.Controls.Image

    Friend WithEvents TwRectSection As System.Windows.Controls.Image

    Friend WithEvents TwChSection As System.Windows.Controls.Image

    Friend WithEvents TwArchSection As System.Windows.Controls.Image

    Friend WithEvents BenchDep As System.Windows.Controls.Image

    Friend WithEvents BenchFlat As System.Windows.Controls.Image

    Friend WithEvents BenchHalf As System.Windows.Controls.Image

    Friend WithEvents BenchFull As System.Windows.Controls.Image

    Friend WithEvents BenchImp As System.Windows.Controls.Image

    Friend WithEvents OpenPipe As System.Windows.Controls.Image

    Friend WithEvents MHole As System.Windows.Controls.Image

    Friend WithEvents JunctBox As System.Windows.Controls.Image

    Friend WithEvents EndWall As System.Windows.Controls.Image

    Friend WithEvents SendOutflow As System.Windows.Controls.Image

    Friend WithEvents SendOutflowCh As System.Windows.Controls.Image

    Friend WithEvents SurfaceElev As System.Windows.Controls.Image

    Friend WithEvents Alignment As System.Windows.Controls.Image

    Friend WithEvents Riprap As System.Windows.Controls.Image

    Friend WithEvents TabRunoff As System.Windows.Controls.TabItem

    Friend WithEvents RunoffInputGrid As C1.WPF.FlexGrid.C1FlexGrid

    Friend WithEvents TabInlet As System.Windows.Controls.TabItem

    Friend WithEvents InletsInputGrid As C1.WPF.FlexGrid.C1FlexGrid

    Friend WithEvents InletHelp As System.Windows.Controls.Canvas

    Friend WithEvents Manhole As System.Windows.Controls.Image

    Friend WithEvents CurbInlet As System.Windows.Controls.Image

    Friend WithEvents GrateInlet As System.Windows.Controls.Image

    Friend WithEvents CombInlet As System.Windows.Controls.Image

    Friend WithEvents DropCurb As System.Windows.Controls.Image

    Friend WithEvents DropGrate As System.Windows.Controls.Image

    Friend WithEvents HeadwallProj As System.Windows.Controls.Image

    Friend WithEvents HeadwallSqr As System.Windows.Controls.Image

    Friend WithEvents HeadwallMit As System.Windows.Controls.Image

    Friend WithEvents HeadwallBvd As System.Windows.Controls.Image

    Friend WithEvents HeadwallWeir As System.Windows.Controls.Image

    Friend WithEvents Generic As System.Windows.Controls.Image

    Friend WithEvents None As System.Windows.Controls.Image

    Friend WithEvents GutterSection As System.Windows.Controls.Image

    Friend WithEvents DropGrateSec As System.Windows.Controls.Image

    Friend WithEvents DropCurbSec As System.Windows.Controls.Image

    Friend WithEvents ChannelInlet As System.Windows.Controls.Image

    Friend WithEvents GutterSecInclined As System.Windows.Controls.Image

    Friend WithEvents TabResults As System.Windows.Controls.TabItem

    Friend WithEvents ResultsInputGrid As C1.WPF.FlexGrid.C1FlexGrid

    Friend WithEvents TabCrossing As System.Windows.Controls.TabItem

    Friend WithEvents CrossInputGrid As C1.WPF.FlexGrid.C1FlexGrid

    Friend WithEvents ButLinesDel As System.Windows.Controls.Button

    Friend WithEvents ButLinesNext As System.Windows.Controls.Button

    Friend WithEvents ButLinesPrev As System.Windows.Controls.Button

    Friend WithEvents ButLinesAdd As System.Windows.Controls.Button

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
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/StormwaterStudio;component/mainwindow.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

End Class
