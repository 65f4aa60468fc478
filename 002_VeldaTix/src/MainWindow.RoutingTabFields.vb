' Declares, as part of the partial MainWindow class, WithEvents fields referring to the window's
' buttons, progress bar, radio buttons, grid row definitions and label, so the class's methods can
' read and set these controls and handle their events with Handles clauses.
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Windows.Media.Effects
Partial Public Class MainWindow

    Inherits System.Windows.Window

    Friend WithEvents malcomButOk As System.Windows.Controls.Button
    Friend WithEvents MalcomBar As System.Windows.Controls.ProgressBar
    ''' <summary>
    ''' The Reach, Junct and Route fields each come as a trio of Pre, Post and None radio buttons.
    ''' </summary>
    Friend WithEvents RadReachPre As System.Windows.Controls.RadioButton
    Friend WithEvents RadReachPost As System.Windows.Controls.RadioButton
    Friend WithEvents RadReachNone As System.Windows.Controls.RadioButton
    Friend WithEvents ButLookUpNv As System.Windows.Controls.Button
    Friend WithEvents RadJunctPre As System.Windows.Controls.RadioButton
    Friend WithEvents RadJunctPost As System.Windows.Controls.RadioButton
    Friend WithEvents RadJunctNone As System.Windows.Controls.RadioButton
    Friend WithEvents InterRowDef As System.Windows.Controls.RowDefinition
    Friend WithEvents WetRowDef As System.Windows.Controls.RowDefinition
    Friend WithEvents FPRowDef As System.Windows.Controls.RowDefinition
    Friend WithEvents RadRoutePre As System.Windows.Controls.RadioButton
    Friend WithEvents RadRoutePost As System.Windows.Controls.RadioButton
    Friend WithEvents RadRouteNone As System.Windows.Controls.RadioButton
    Friend WithEvents UpperPond As System.Windows.Controls.Label
    Friend WithEvents RadRouteOptNone As System.Windows.Controls.RadioButton

End Class
