Imports System.Windows.Markup
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports C1.Chart
Imports C1.WPF.C1Chart
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports System.Security.Permissions


Partial Public Class MainWindow
    Inherits Window


    'The next two routines are for the Input tab capture slot
    Private Sub InlLoccmb_DropDownClosed(sender As Object, e As EventArgs) Handles InlLoccmb.DropDownClosed
        ' An unchanged choice exits before the calc is marked stale and the rows and design
        ' variable are reset.
        If InlSag(InNo) = InlLoccmb.SelectedIndex Then Exit Sub 'the same, so forget it
        InlSag(InNo) = InlLoccmb.SelectedIndex 'change it

        InCurrentCalc(InNo) = False
        UpdateInOutputGrid()
        IsEditingSurface = False
        PlotDirectorIn()
        UpdateInList() 'dataview
        'Next lines set visibility of options
        Select Case InlLoccmb.SelectedIndex
            Case 0  'capture assume centerline of elev band
                InInputGrid.Rows(7).Visible = False 'unknown option
                InInputGrid.Rows(15).Visible = True 'gs option
                InInputGrid.Item(15, 0) = Format(InGs(InNo), UnitFormat)
                InInputGrid.Item(16, 0) = Format(GutterNv(InNo), "0.000")
                InInputGrid.Rows(16).Visible = True
            Case 1  'capture treat as unknown slope
                ' The gutter slope is forced to 0 for this option, and the hidden row 15 is
                ' refreshed to show that value.
                InGs(InNo) = 0 '(created this case, and shouldn't default to non-zero here)
                InInputGrid.Rows(15).Visible = False 'gs option
                InInputGrid.Rows(7).Visible = True 'unknown option
                InInputGrid.Item(15, 0) = Format(InGs(InNo), UnitFormat)
                InInputGrid.Rows(16).Visible = False
                ' Other inlet types keep the current grid selection.
                Select Case Inltype(InNo)
                    Case 1 'repeated degraded layer (RDL) is displayed
                        ' Type 1 hides row 7 again, right after it was shown above.
                        InInputGrid.Rows(7).Visible = False 'unknown option
                        InInputGrid.Select(4, 0, False) 'make design variable 1
                    Case 3
                        InInputGrid.Select(4, 0, False) 'make design variable 1
                    Case 2, 5
                        'treat as sf_fx
                        InInputGrid.Select(5, 0, False) 'make design variable 2
                End Select
        End Select
    End Sub

    Private Sub btnSettingsIn_Click(sender As Object, e As RoutedEventArgs) Handles btnSettingsIn.Click
        Dim OldUnits As Boolean
        ' Units are read before the dialog so a change made in it can be detected.
        OldUnits = GoMetric
        Dim P As New ProjectSettings
        P.ShowDialog()
        ' On a unit change both the saved settings and the loaded IDF and precipitation paths are
        ' cleared, and the method exits before the per-inlet reset below.
        If GoMetric <> OldUnits Then 'you need to completely rebuild the project
            My.Settings.IDFFilePathSetting = "" 'default data to be used when data is changed in one unit and the other 
            IDFFilePath = ""
            IdfFilename = ""
            My.Settings.PrecipFilePathSetting = "" 'default data to be used when data is changed in one unit and the other 
            PrecipFilePath = ""
            PrecipFilename = ""
            NewProject() 'forget the current project
            Msg = "Default IDF Curves have been loaded."
            MessageBox.Show(Msg, "Startup", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        'Otherwise the units were not changed
        For SharedIndex = 1 To Max
            NPointsIn(SharedIndex) = 0 'Changed to number of points in the calc  
            InCurrentCalc(SharedIndex) = False
        Next
        UpdateInInputGrid()
        UpdateInOutputGrid()
        PlotDirectorIn()
        SetWindowTitle()
    End Sub

    Private Sub BtnInSection_Click(sender As Object, e As RoutedEventArgs) Handles BtnInSection.Click
        ' Clicking an already checked toggle unchecks it, so it is rechecked here; one of the two
        ' plot buttons always stays checked.
        If Not BtnInSection.IsChecked Then
            BtnInSection.IsChecked = True 'recheck...  
            Exit Sub
        End If
        BtnInRating.IsChecked = False
        PlotInSec()
    End Sub

    Private Sub BtnInRating_Click(sender As Object, e As RoutedEventArgs) Handles BtnInRating.Click
        ' Same as the section button: a click on the checked button only restores its checked
        ' state.
        If Not BtnInRating.IsChecked Then
            BtnInRating.IsChecked = True 'recheck...  
            Exit Sub
        End If
        BtnInSection.IsChecked = False
        PlotInRating()
    End Sub

End Class
