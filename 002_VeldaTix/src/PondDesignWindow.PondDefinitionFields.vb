' Declares the WPF controls of one step of the pond design window as Friend WithEvents fields, so
' Handles clauses in other parts of this partial class can attach to their events. The controls
' cover picking, copying, pasting, deleting and naming a pond, two FlexGrids, a chart legend and
' title, a canvas, storage warning labels, export and save menu items, and buttons that move
' between the Step2 and Step3 tabs. The class implements IComponentConnector, the interface
' through which XAML loading hands named elements to these fields.
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Imports System.Windows.Controls.Primitives
Imports System.Deployment.Application
Imports System.Windows.Markup
Imports System.Windows.Threading
Partial Public Class PondDesignWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    
    ''' <summary>
    ''' Because the field is WithEvents, assigning a different TabItem to it moves any
    ''' Handles-clause handlers to the new object.
    ''' </summary>
    Friend WithEvents Step2 As System.Windows.Controls.TabItem
    
    Friend WithEvents PondNocmb As System.Windows.Controls.ComboBox
    
    Friend WithEvents PondCopyBut As System.Windows.Controls.Button
    
    Friend WithEvents PondPasteBut As System.Windows.Controls.Button
    
    Friend WithEvents PondDeleteBut As System.Windows.Controls.Button
    
    Friend WithEvents PondName As System.Windows.Controls.TextBox
    
    ''' <summary>
    ''' These four are ToggleButtons, which have no group behaviour of their own, so turning one on
    ''' does not turn the others off.
    ''' </summary>
    Friend WithEvents PondContoursBut As System.Windows.Controls.Primitives.ToggleButton
    
    Friend WithEvents PondManualBut As System.Windows.Controls.Primitives.ToggleButton
    
    Friend WithEvents PondTrapezoidBut As System.Windows.Controls.Primitives.ToggleButton
    
    Friend WithEvents PondChambersBut As System.Windows.Controls.Primitives.ToggleButton
    
    ''' <summary>
    ''' PondGrid and PondContoursGrid are separate FlexGrid instances.
    ''' </summary>
    Friend WithEvents PondGrid As C1.WPF.FlexGrid.C1FlexGrid
    
    Friend WithEvents DockPond As System.Windows.Controls.DockPanel
    
    Friend WithEvents PondClearBut As System.Windows.Controls.Button
    
    Friend WithEvents PondApplyBut As System.Windows.Controls.Button
    
    Friend WithEvents ButIncPond As System.Windows.Controls.Button
    
    Friend WithEvents ButDecPond As System.Windows.Controls.Button
    
    Friend WithEvents NextStep3But As System.Windows.Controls.Button
    
    Friend WithEvents BackStep1But As System.Windows.Controls.Button
    
    Friend WithEvents UgXAxisLabel As System.Windows.Controls.Label
    
    Friend WithEvents UgYAxisLabel As System.Windows.Controls.Label
    
    ''' <summary>
    ''' WPF unchecks the other RadioButtons that share a parent or GroupName when one of these is
    ''' checked.
    ''' </summary>
    Friend WithEvents PondInputRadBut As System.Windows.Controls.RadioButton
    
    Friend WithEvents PondUGLayRadBut As System.Windows.Controls.RadioButton
    
    Friend WithEvents PondChart2DRadBut As System.Windows.Controls.RadioButton
    
    Friend WithEvents PondChart3DRadBut As System.Windows.Controls.RadioButton
    
    Friend WithEvents PondHelpRadBut As System.Windows.Controls.RadioButton
    
    Friend WithEvents PondTab As System.Windows.Controls.TabControl
    
    Friend WithEvents PondContoursGrid As C1.WPF.FlexGrid.C1FlexGrid
    
    Friend WithEvents MenuExportPondGrid As System.Windows.Controls.MenuItem
    
    Friend WithEvents DoneBut As System.Windows.Controls.Button
    
    Friend WithEvents StorageWarning As System.Windows.Controls.Label
    
    Friend WithEvents MenuSavePondChart As System.Windows.Controls.MenuItem
    
    Friend WithEvents Pond2DLegend As C1.WPF.C1Chart.C1ChartLegend
    
    Friend WithEvents Pond2DChartTitle As System.Windows.Controls.TextBlock
    
    Friend WithEvents StorageWarning2 As System.Windows.Controls.Label
    
    Friend WithEvents UGLGrid As System.Windows.Controls.Grid
    
    Friend WithEvents CanvasUGL As System.Windows.Controls.Canvas
    
    Friend WithEvents MenuSaveUGLayout As System.Windows.Controls.MenuItem
    
    ''' <summary>
    ''' Step3 is a second TabItem field, next to Step2.
    ''' </summary>
    Friend WithEvents Step3 As System.Windows.Controls.TabItem
    
End Class
