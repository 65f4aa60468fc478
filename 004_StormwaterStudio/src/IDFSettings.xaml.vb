' A dialog for two IDF settings that maps combo box positions to fixed numbers and back. On load
' it selects the entries matching the current IDFIndex6 and IDFIndex8; OK writes the chosen
' numbers back and marks the IDF file as needing saving, while Cancel closes without writing
' selections.
Imports System.Windows
Imports System.Windows.Controls
Public Class IDFSettings
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Dim workingHeight As Double = System.Windows.SystemParameters.WorkArea.Height
        Dim workingWidth As Double = System.Windows.SystemParameters.WorkArea.Width
        Me.Width = 600
        Me.Height = 210
        Me.Left = (workingWidth - Me.Width) * 0.5
        ' The 0.3 factor puts the window above centre; a 900-high work area gives Top = (900 -
        ' 210) * 0.3 = 207.
        Me.Top = (workingHeight - Me.Height) * 0.3
        ' Keeps the window on screen when the work area is smaller than the window.
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5
    End Sub
    Private Sub ButOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButOk.Click
        ' If no entry is selected, the index is -1 and the stored value is left unchanged.
        Select Case cmbIDFIndex6.SelectedIndex
            Case 0
                IDFIndex6 = 15
            Case 1
                IDFIndex6 = 20
            Case 2
                IDFIndex6 = 25
        End Select
        Select Case cmbIDFIndex8.SelectedIndex
            Case 0
                IDFIndex8 = 100
            Case 1
                IDFIndex8 = 200
            Case 2
                IDFIndex8 = 500
        End Select
        INeedSaved.IDFFile = True
        Me.Close()
    End Sub
    Private Sub ButCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButCancel.Click
        Me.Close()
    End Sub
    Private Sub IDFSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Select Case IDFIndex6
            Case 15
                cmbIDFIndex6.SelectedIndex = 0
            Case 20
                cmbIDFIndex6.SelectedIndex = 1
            Case 25
                cmbIDFIndex6.SelectedIndex = 2
            ' Any unlisted value is overwritten at once, so the reset holds even if the dialog is
            ' then cancelled.
            Case Else
                IDFIndex6 = 25
                cmbIDFIndex6.SelectedIndex = 2
        End Select
        Select Case IDFIndex8
            Case 100
                cmbIDFIndex8.SelectedIndex = 0
            Case 200
                cmbIDFIndex8.SelectedIndex = 1
            Case 500
                cmbIDFIndex8.SelectedIndex = 2
            Case Else
                IDFIndex8 = 100
                cmbIDFIndex8.SelectedIndex = 0
        End Select
        Me.Title = "IDF Settings for " + MainMod.IdfFilename
    End Sub
End Class
