Imports C1.WPF.FlexGrid
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' WithEvents lets Handles clauses in any part of MainWindow bind to this field's events, and
    ''' reassigning the field moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents MenuExportTableGrid As MenuItem
    Friend WithEvents GridSplit As GridSplitter
    Friend WithEvents ModRatTrialsChk As CheckBox
    Friend WithEvents EDLinesCheck As CheckBox
    Friend WithEvents ChartsGrid As Grid
    Friend WithEvents HydChartDetTime As TextBlock
End Class
