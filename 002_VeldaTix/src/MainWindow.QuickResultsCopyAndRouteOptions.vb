' Keeps the quick-results grid and its copy menu item in step with Expander1, shows or hides the
' pond-routing inputs for whichever route option is clicked, and copies the quick-results grid to
' the clipboard on request. The expander and route-option handlers only change Visibility, so the
' visible state always matches the most recent event.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.Windows.Media.Effects
Imports C1.WPF
Imports System.Math

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on MenuCopyQuickResultsGrid_Click can bind to it;
    ''' its Visibility is switched together with GridQuickResults by the expander handlers.
    ''' </summary>
    Friend WithEvents MenuCopyQuickResultsGrid As MenuItem

#Region "VeldaTix tab (DataGridFPId)"


    ''' <summary>
    ''' Hides the grid and its copy item together, so the copy command is not offered while the grid
    ''' is collapsed.
    ''' </summary>
    Private Sub Expander1_Collapsed(sender As Object, e As RoutedEventArgs) Handles Expander1.Collapsed
        GridQuickResults.Visibility = Windows.Visibility.Collapsed
        MenuCopyQuickResultsGrid.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub Expander1_Expanded(sender As Object, e As RoutedEventArgs) Handles Expander1.Expanded
        GridQuickResults.Visibility = Windows.Visibility.Visible
        MenuCopyQuickResultsGrid.Visibility = Windows.Visibility.Visible
    End Sub

#End Region

#Region "Pond Routing"

    ''' <summary>
    ''' Each route-option handler sets all seven of the same controls, so the result does not depend
    ''' on which option was chosen before; this one shows the lower-pond name and its edit button
    ''' and hides the wet-elevation input.
    ''' </summary>
    Private Sub RadRouteOptInter_Click(sender As Object, e As RoutedEventArgs) Handles RadRouteOptInter.Click
        WetPondLabel.Visibility = Windows.Visibility.Collapsed
        RouteWetElev.Visibility = Windows.Visibility.Collapsed
        LowerPond.Visibility = Windows.Visibility.Visible
        RouteLowPondName.Visibility = Windows.Visibility.Visible
        PondIntEditBut.Visibility = Windows.Visibility.Visible
        FPOptBorder.Visibility = Windows.Visibility.Collapsed
        FPOptGrid.Visibility = Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Shows only the wet-pond label and elevation input, the reverse of the lower-pond controls
    ''' set above.
    ''' </summary>
    Private Sub RadRouteOptWet_Click(sender As Object, e As RoutedEventArgs) Handles RadRouteOptWet.Click
        WetPondLabel.Visibility = Windows.Visibility.Visible
        RouteWetElev.Visibility = Windows.Visibility.Visible
        LowerPond.Visibility = Windows.Visibility.Collapsed
        RouteLowPondName.Visibility = Windows.Visibility.Collapsed
        PondIntEditBut.Visibility = Windows.Visibility.Collapsed
        FPOptBorder.Visibility = Windows.Visibility.Collapsed
        FPOptGrid.Visibility = Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Collapses all seven controls, so this option shows no option-specific inputs.
    ''' </summary>
    Private Sub RadRouteOptTw_Click(sender As Object, e As RoutedEventArgs) Handles RadRouteOptTw.Click
        WetPondLabel.Visibility = Windows.Visibility.Collapsed
        RouteWetElev.Visibility = Windows.Visibility.Collapsed
        LowerPond.Visibility = Windows.Visibility.Collapsed
        RouteLowPondName.Visibility = Windows.Visibility.Collapsed
        PondIntEditBut.Visibility = Windows.Visibility.Collapsed
        FPOptBorder.Visibility = Windows.Visibility.Collapsed
        FPOptGrid.Visibility = Windows.Visibility.Collapsed
    End Sub

#End Region

#Region "Divert Hydrograph"


    Private Sub divertOptFR_Checked(sender As Object, e As RoutedEventArgs) Handles divertOptFR.Checked
    End Sub

    Private Sub divertOptCQ_Checked(sender As Object, e As RoutedEventArgs) Handles divertOptCQ.Checked
    End Sub

    Private Sub divertOptFF_Checked(sender As Object, e As RoutedEventArgs) Handles divertOptFF.Checked
    End Sub

    Private Sub divertOptPS_Checked(sender As Object, e As RoutedEventArgs) Handles divertOptPS.Checked
    End Sub

#End Region


    ''' <summary>
    ''' Copies GridQuickResults through FlexGridUtils.CopyFormatted, then reports the copy in the
    ''' status bar.
    ''' </summary>
    Private Sub MenuCopyQuickResultsGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyQuickResultsGrid.Click
        FlexGridUtils.CopyFormatted(GridQuickResults)
        Me.StatusText.Text = "Quick Results copied to clipboard"
    End Sub
End Class
