Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Dim HydraulicGradeLineOn As Boolean


#Region " Pond Control Tab Handlers "


    ''' <summary>
    ''' Switching ponds reloads the name, resets the storage type to Contours and rebuilds the tab
    ''' for pond Rno.
    ''' </summary>
    Private Sub PondNocmb_DropDownClosed(sender As Object, e As EventArgs) Handles PondNocmb.DropDownClosed
        ' Events raised before the window has loaded are ignored.
        If Not Me.IsLoaded Then Exit Sub

        Rno = PondNocmb.SelectedIndex + 1

        NextStep3But.IsEnabled = False
        PondName.Text = Rv(Rno)

        ReloadPondCombo()

        ' The new pond's top of pond is reset to 0 and the storage type starts on Contours.
        CurrentTopOfPond(Rno) = 0
        StorageIndex = 0

        PondContoursBut.IsChecked = True
        PondChambersBut.IsChecked = False
        PondManualBut.IsChecked = False
        PondTrapezoidBut.IsChecked = False

        SetupPondTab()

        ' The pond plan is redrawn only when it is the visible tab.
        If PondTab.SelectedIndex = 2 Then PlotPondSchematicPlan() 'If user is in Preview Tab, plot it up

        PondName.Focus()

        Me.Title = "Pond No. " + Rno.ToString
        If Rv(Rno) <> "" Then Me.Title = Me.Title + " : " + Rv(Rno)

    End Sub


#End Region


End Class
