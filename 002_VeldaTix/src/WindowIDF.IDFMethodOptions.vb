Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class WindowIDF
    Inherits Window


    ''' <summary>
    ''' Opens the method-choice tab with FinishMe cleared, so a fit started from here ends on tab 4
    ''' unless a map-data Finish button sets FinishMe again.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs) Handles btnNew.Click
        MainTab.SelectedIndex = 1
        FinishMe = False
        ' IDFDevMethod 1 to 5 restores the saved choice. Any other value leaves the options as
        ' they were.
        Select Case IDFDevMethod
            Case 1
                OptionMapData.IsChecked = True
                OptionHydro35.IsChecked = True
            ' IDFMethod writes 2 whenever map data is checked without Hydro-35, and 2 is restored
            ' here as the NOAA option.
            Case 2
                OptionMapData.IsChecked = True
                OptionNOAA.IsChecked = True
            Case 3
                OptionExistingPts.IsChecked = True
            Case 4
                OptionCoeff.IsChecked = True
                OptionCoeffBDE.IsChecked = True
            ' Likewise, IDFMethod writes 5 for any coefficient entry not in B-D-E form, and 5
            ' comes back here as the polynomial option.
            Case 5
                OptionCoeff.IsChecked = True
                OptionCoeffPoly.IsChecked = True
        End Select
        ' Sub-options are only usable while their parent option is checked.
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        ' Disabling a sub-option keeps its checked state. IDFMethod reads the parent option first,
        ' so a stale check under an unchecked parent is ignored.
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    ''' <summary>
    ''' All three parent-option handlers re-sync both sets of sub-options, because choosing one
    ''' parent unchecks the others.
    ''' </summary>
    Private Sub OptionMapData_Click(sender As Object, e As RoutedEventArgs) Handles OptionMapData.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    Private Sub OptionCoeff_Click(sender As Object, e As RoutedEventArgs) Handles OptionCoeff.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    ''' <summary>
    ''' Existing points have no sub-options of their own. This handler only disables both sets once
    ''' clicking it has unchecked the other parents.
    ''' </summary>
    Private Sub OptionExistingPts_Click(sender As Object, e As RoutedEventArgs) Handles OptionExistingPts.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub


End Class
