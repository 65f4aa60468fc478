' Swaps the pond panel between four views (input, 2D chart, layout and help) when their radio
' buttons are checked, setting the tab index and which overlay controls are visible. SetupPondTab
' loads the pond numbered Rno into the panel's controls and selects its storage-type button. It
' then clears the warnings and scaling state before refreshing the input, the table and the
' stage-storage plot, in that order.
#Region "Imports"

Imports System.Runtime.CompilerServices
Imports System.Data
Imports C1.WPF.C1Chart
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports Microsoft.Win32

#End Region

Partial Public Class PondDesignWindow
    Inherits Window

#Region "Form Variables ---------------------------------------------------------------------------------------------------------------------"

    'Pond
    Dim ImScaling As Boolean

#End Region

    
#Region "Form Methods -----------------------------------------------------------------------------------------------------------------------"


    ''' <summary>
    ''' The IsLoaded guard means a Checked event raised before the window has loaded leaves the tab
    ''' and control visibility untouched.
    ''' </summary>
    Private Sub PondInputRadBut_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondInputRadBut.Checked
        If Me.IsLoaded Then
            PondTab.SelectedIndex = 0
            UGX.Visibility = Visibility.Collapsed
            UGY.Visibility = Visibility.Collapsed
            ShowTargetsCheck.Visibility = Visibility.Collapsed
            ShowExtDetCheck.Visibility = Visibility.Collapsed
            PondX.Visibility = Visibility.Collapsed
            PondY.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Every view handler sets all six overlay controls, so the visibility after a switch depends
    ''' only on the chosen view, not the previous one.
    ''' </summary>
    Private Sub PondChart2DRadBut_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondChart2DRadBut.Checked
        PondTab.SelectedIndex = 1
        UGX.Visibility = Visibility.Collapsed
        UGY.Visibility = Visibility.Collapsed
        ShowTargetsCheck.Visibility = Visibility.Visible
        ShowExtDetCheck.Visibility = Visibility.Visible
        PondX.Visibility = Visibility.Collapsed
        PondY.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' The layout view alone shows PondX and PondY, and it redraws the schematic plan each time it
    ''' is selected.
    ''' </summary>
    Private Sub PondLayoutRadBut_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondLayoutRadBut.Checked
        PondTab.SelectedIndex = 2
        UGX.Visibility = Visibility.Collapsed
        UGY.Visibility = Visibility.Collapsed
        ShowTargetsCheck.Visibility = Visibility.Visible
        ShowExtDetCheck.Visibility = Visibility.Visible
        PondX.Visibility = Visibility.Visible
        PondY.Visibility = Visibility.Visible
        PlotPondSchematicPlan()
    End Sub

    ''' <summary>
    ''' The diagram image is set when the help view is selected, before the overlay controls are
    ''' hidden.
    ''' </summary>
    Private Sub PondHelpRadBut_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PondHelpRadBut.Checked
        PondTab.SelectedIndex = 3
        SetPondDiagramImage()
        UGX.Visibility = Visibility.Collapsed
        UGY.Visibility = Visibility.Collapsed
        ShowTargetsCheck.Visibility = Visibility.Collapsed
        ShowExtDetCheck.Visibility = Visibility.Collapsed
        PondX.Visibility = Visibility.Collapsed
        PondY.Visibility = Visibility.Collapsed
    End Sub


#End Region

#Region "Form Functions ---------------------------------------------------------------------------------------------------------------------"

    Public Sub SetupPondTab()
        ' The combo index is zero-based while Rno starts at 1, so pond 1 maps to index 0.
        PondNocmb.SelectedIndex = Rno - 1
        PondName.Text = Rv(Rno)
        HighlightPondButs()
        ' Types 0 to 3 are tested in order and the loop exits at the first match, so the lowest
        ' flagged type wins; if none is flagged, StorageIndex and the buttons keep their previous
        ' state.
        For i As Integer = 0 To 3
            If StorageType(i, Rno) Then
                StorageIndex = i
                Select Case i
                    Case 0
                        PondContoursBut.IsChecked = True
                        Exit For
                    Case 1
                        PondTrapezoidBut.IsChecked = True
                        Exit For
                    Case 2
                        PondChambersBut.IsChecked = True
                        Exit For
                    Case 3
                        PondManualBut.IsChecked = True
                        Exit For
                End Select
            End If
        Next
        ' Hiding the warnings and scale buttons here stops state from the previously shown pond
        ' carrying over.
        StorageWarning.Visibility = Visibility.Hidden
        StorageWarning2.Visibility = Visibility.Hidden
        ImScaling = False
        ButScalePondUp.Visibility = Visibility.Hidden
        ButScalePondDn.Visibility = Visibility.Hidden
        SetupPondInput()
        SetupPondTable()
        PlotStageStorage()
    End Sub

#End Region

End Class
