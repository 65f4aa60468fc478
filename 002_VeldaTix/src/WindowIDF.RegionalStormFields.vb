Imports Microsoft.Win32
Imports System.ComponentModel

Partial Public Class WindowIDF

    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector
    
    
    ''' <summary>
    ''' Every field here stays Nothing until the XAML is loaded and its named elements are
    ''' connected, so no code may read these controls before InitializeComponent has run.
    ''' </summary>
    Friend WithEvents Index58 As System.Windows.Controls.TreeViewItem
    
    
    ''' <summary>
    ''' NJDEPStorm is declared WithEvents, so any handler that names it in a Handles clause is
    ''' attached when the field is assigned and detached if the field is later reassigned or set to
    ''' Nothing.
    ''' </summary>
    Friend WithEvents NJDEPStorm As System.Windows.Controls.TreeViewItem
    
    
    ''' <summary>
    ''' TreeNJDEP is a TextBlock rather than a TreeViewItem, so it holds text but no child items,
    ''' and code that casts these fields to TreeViewItem must leave it out.
    ''' </summary>
    Friend WithEvents TreeNJDEP As System.Windows.Controls.TextBlock
    
    
    ''' <summary>
    ''' The Index fields are numbered in one sequence, from Index58 to Index88, across all the
    ''' groups in this file. The number alone doesn't show which group a field belongs to.
    ''' </summary>
    Friend WithEvents Index59 As System.Windows.Controls.TreeViewItem
    
    
    ''' <summary>
    ''' As with NJDEPStorm, assigning this WithEvents field wires up any Handles clauses that name
    ''' it.
    ''' </summary>
    Friend WithEvents NRCSStorms As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents TreeNRCS As System.Windows.Controls.TextBlock
    
    
    ''' <summary>
    ''' Index60 through Index79 are twenty consecutive fields. Which item contains which comes from
    ''' the loaded markup, not from this declaration order.
    ''' </summary>
    Friend WithEvents Index60 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index61 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index62 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index63 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index64 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index65 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index66 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index67 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index68 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index69 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index70 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index71 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index72 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index73 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index74 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index75 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index76 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index77 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index78 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index79 As System.Windows.Controls.TreeViewItem
    
    
    ''' <summary>
    ''' FDOTStorms follows the same pattern as the other TreeViewItem fields declared with a paired
    ''' TextBlock.
    ''' </summary>
    Friend WithEvents FDOTStorms As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents TreeFLDOT As System.Windows.Controls.TextBlock
    
    
    ''' <summary>
    ''' Index80 through Index86 are seven consecutive TreeViewItem fields.
    ''' </summary>
    Friend WithEvents Index80 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index81 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index82 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index83 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index84 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index85 As System.Windows.Controls.TreeViewItem
    
    
    Friend WithEvents Index86 As System.Windows.Controls.TreeViewItem
    
    
    ''' <summary>
    ''' AustinStorms follows the same WithEvents TreeViewItem pattern.
    ''' </summary>
    Friend WithEvents AustinStorms As System.Windows.Controls.TreeViewItem
    
    
    ''' <summary>
    ''' TreeAustin is a TextBlock, like TreeNJDEP, TreeNRCS and TreeFLDOT.
    ''' </summary>
    Friend WithEvents TreeAustin As System.Windows.Controls.TextBlock
    
    
    Friend WithEvents Index87 As System.Windows.Controls.TreeViewItem
    
    
    ''' <summary>
    ''' Index88 is the last numbered field in the sequence.
    ''' </summary>
    Friend WithEvents Index88 As System.Windows.Controls.TreeViewItem
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/VeldaTix;component/windowidf.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
End Class
