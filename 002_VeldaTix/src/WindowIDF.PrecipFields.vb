Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid

Partial Public Class WindowIDF
    Inherits System.Windows.Window

    ' Properties and Variables ------------------------------------------------------------------------------------------------

    ' ComboBox Variables


    ' TreeView
    Private selectedTVI As System.Windows.Controls.TreeViewItem ' Represents the selected Items of the TreeView

    ' Storm Chart
    ''' <summary>
    ''' Starts as False, like FinishMe. Its meaning comes only from the code that sets and reads it.
    ''' </summary>
    Private WaitAMinute As Boolean


#Region "Precip Variables"

    ''' <summary>
    ''' Single keeps about seven significant digits, so sums and products of these fields round at
    ''' that precision. All of these fields start at 0 until assigned. Dividing a Single by 0 gives
    ''' Infinity or NaN instead of raising an error, so an unassigned value can reach later results
    ''' without any error.
    ''' </summary>
    Private Hour1Depth2Yr As Single
    Private Hour1Depth100Yr As Single

    ''' <summary>
    ''' Intercept and slope are kept as separate fields for the 2-year and 100-year cases. Code that
    ''' updates one of a pair and not the other leaves them out of step.
    ''' </summary>
    Private Intercept2Yr As Single
    Private Slope2Yr As Single

    Private Intercept100Yr As Single
    Private Slope100Yr As Single

    Private Offset2Yr As Single
    Private Elevation100Yr As Single

#End Region


    ' Controls


End Class
