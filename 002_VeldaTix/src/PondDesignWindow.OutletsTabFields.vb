Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Because these fields are declared WithEvents, Handles clauses can bind to their controls'
    ''' events, and assigning a different control to a field moves those handlers from the old
    ''' control to the new one.
    ''' </summary>
    Friend WithEvents OrificeDropDown As Button
    Friend WithEvents MenuOrif1 As MenuItem
    Friend WithEvents MenuOrif2 As MenuItem
    Friend WithEvents MenuOrif3 As MenuItem
    Friend WithEvents WeirDropDown As Button
    Friend WithEvents MenuWeir1 As MenuItem
    Friend WithEvents MenuWeir2 As MenuItem
    Friend WithEvents MenuWeir3 As MenuItem
    Friend WithEvents DockOutlets As DockPanel
    Friend WithEvents OutletsApplyBut As Button
    Friend WithEvents OutletsClearBut As Button
    ''' <summary>
    ''' ToggleButton.IsChecked is a nullable Boolean, so reading it directly as True/False must
    ''' allow for Nothing. The same applies to the CheckBox fields below, since CheckBox derives
    ''' from ToggleButton.
    ''' </summary>
    Friend WithEvents ButAuto As Primitives.ToggleButton
    Friend WithEvents ButIncrease As Button
    Friend WithEvents ButDecrease As Button
    Friend WithEvents TrialRouteBut As Button
    ''' <summary>
    ''' ButAutoRoute is also a ToggleButton, so its IsChecked has the same three-state value as
    ''' ButAuto's.
    ''' </summary>
    Friend WithEvents ButAutoRoute As Primitives.ToggleButton
    Friend WithEvents FinishBut As Button
    Friend WithEvents BackStep2But As Button
    ''' <summary>
    ''' RadioButton derives from ToggleButton, so each of these IsChecked values is a nullable
    ''' Boolean too.
    ''' </summary>
    Friend WithEvents OutletTableRadBut As RadioButton
    Friend WithEvents OutletSchematicRadBut As RadioButton
    Friend WithEvents OutletChartRadBut As RadioButton
    Friend WithEvents OutletDrainTimeRadBut As RadioButton
    Friend WithEvents OutletTrialRadBut As RadioButton
    Friend WithEvents OutletHelpRadBut As RadioButton
    ''' <summary>
    ''' Width and Height on these grid definitions are GridLength values, so resizing them means
    ''' assigning a new GridLength rather than a plain number.
    ''' </summary>
    Friend WithEvents SchematicCol As ColumnDefinition
    Friend WithEvents SchematicRow As RowDefinition
    Friend WithEvents MenuExportStgVQGrid As MenuItem
End Class
