''' <summary>
''' Maps three combo box selections to and from fixed numbers held in IDFIndex6, IDFIndex7 and
''' IDFIndex8. On load, each stored number selects its matching entry, and a number with no match is
''' first reset to a default (25, 50 or 100). OK writes the chosen numbers back and closes, while
''' Cancel closes without writing anything.
''' </summary>
Public Class IDFSettings

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Dim Ht1 As System.Double = SystemParameters.WorkArea.Height
        Dim Wd1 As System.Double = SystemParameters.WorkArea.Width
        Width = 630
        Height = 210
        ' Centres horizontally and puts the top 30% of the spare height down, e.g. a 1080-high
        ' work area gives Top = (1080 - 210) * 0.30 = 261.
        Left = (Wd1 - Width) * 0.5
        Top = (Ht1 - Height) * 0.30
        ' A work area smaller than the window would give a negative position, so it is moved to 5
        ' instead.
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5
    End Sub

    Private Sub ButOk_Click(sender As Object, e As RoutedEventArgs) Handles ButOk.Click
        ' A SelectedIndex of -1 matches no case, so the stored value stays unchanged.
        Select Case cmbIDFIndex6.SelectedIndex
            Case 0 : IDFIndex6 = 15
            Case 1 : IDFIndex6 = 20
            Case 2 : IDFIndex6 = 25
            Case 3 : IDFIndex6 = 50
        End Select

        Select Case cmbIDFIndex7.SelectedIndex
            Case 0 : IDFIndex7 = 50
            Case 1 : IDFIndex7 = 100
        End Select

        Select Case cmbIDFIndex8.SelectedIndex
            Case 0 : IDFIndex8 = 100
            Case 1 : IDFIndex8 = 200
            Case 2 : IDFIndex8 = 500
        End Select
        Me.Close()
    End Sub
    Private Sub ButCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButCancel.Click
        Me.Close()
    End Sub

    Private Sub IDFSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Select Case IDFIndex6
            Case 15 : cmbIDFIndex6.SelectedIndex = 0
            Case 20 : cmbIDFIndex6.SelectedIndex = 1
            Case 25 : cmbIDFIndex6.SelectedIndex = 2
            Case 50 : cmbIDFIndex6.SelectedIndex = 3
            Case Else
                IDFIndex6 = 25
                cmbIDFIndex6.SelectedIndex = 2
        End Select

        Select Case IDFIndex7
            Case 50 : cmbIDFIndex7.SelectedIndex = 0
            Case 100 : cmbIDFIndex7.SelectedIndex = 1
            Case Else
                IDFIndex7 = 50
                cmbIDFIndex7.SelectedIndex = 0
        End Select

        Select Case IDFIndex8
            Case 100 : cmbIDFIndex8.SelectedIndex = 0
            Case 200 : cmbIDFIndex8.SelectedIndex = 1
            Case 500 : cmbIDFIndex8.SelectedIndex = 2
            Case Else
                IDFIndex8 = 100
                cmbIDFIndex8.SelectedIndex = 0
        End Select
        Title = "IDF Settings for " & IdfFilename
    End Sub
End Class
