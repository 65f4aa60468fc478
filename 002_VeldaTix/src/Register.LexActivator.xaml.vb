' Runs the registration window through the LexActivator library. On load it asks the library
' whether the product is activated, then relabels the buttons so the same trial button either
' deactivates or continues in trial mode. Activation sets the typed key, activates it, and then
' reads a custom license field to choose a license caption and a server-check interval. Each
' outcome writes IsReg and License into My.Settings. Only the paths that close the window call
' Save, so failures change the flags in memory but leave the window open.
Imports System.Windows
Imports System.Windows.Media

Imports C1.WPF.C1Chart

Public Class Register

    ''' <summary>
    ''' Holds the last LexActivator result code for the load handler and the deactivate path;
    ''' ActivateProduct declares its own local of the same name and does not touch this field.
    ''' </summary>
    Dim status As Integer

    Private Sub Register_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The library's answer decides the layout. On LA_OK, IsReg is forced True so TryBut_Click
        ' later takes the deactivate branch; any other code leaves IsReg as it was saved.
        status = Cryptlex.LexActivator.IsProductActivated()
        If status = Cryptlex.LexActivator.LA_OK Then
            My.Settings.IsReg = True
            Text1.Text = "This product is currently registered. To free-up this license to use on another computer, click Deactivate."
            ' Deactivation needs no key because DeactivateProduct takes no argument, so the box is
            ' greyed with a hint and registering again is disabled.
            SerialText.Foreground = Brushes.LightGray
            SerialText.Text = "(Not required to deactivate)"
            RegBut.IsEnabled = False
            PurchaseBut.IsEnabled = True
            PurchaseBut.Content = "Upgrade..."
            PurchaseBut.ToolTip = "Upgrade your License to an Unlimited Site"

            TryBut.Content = "Deactivate..."
            TryBut.ToolTip = "Deactivates the license for this computer"
        Else
            Text1.Text = "You must register to unlock the full capabilities of VeldaTix or continue in trial mode to evaluate the software."
            SerialText.Text = ""
            SerialText.Foreground = Brushes.Black
            RegBut.IsEnabled = True
            PurchaseBut.IsEnabled = True
            PurchaseBut.Content = "Purchase now..."
            PurchaseBut.ToolTip = "Purchase a serial number online"

            TryBut.Content = "Use Trial"
            TryBut.ToolTip = "Use software in trial mode"
        End If
    End Sub

    Private Sub TryBut_Click(sender As Object, e As RoutedEventArgs) Handles TryBut.Click
        'try, to ensure settings get written.
        Try
            ' Settings are cleared and saved only after DeactivateProduct returns LA_OK, so a
            ' declined or failed deactivation leaves IsReg True and the window open.
            If My.Settings.IsReg = True Then
                Msg = "Deactivate license for this computer?"
                Dim fl As MessageBoxResult
                fl = MessageBox.Show(Msg, "Deactivate License", MessageBoxButton.YesNo, MessageBoxImage.Question)
                If fl = MessageBoxResult.Yes Then
                    status = Cryptlex.LexActivator.DeactivateProduct()
                    If status = Cryptlex.LexActivator.LA_OK Then
                        Msg = "Deactivation succeeded!"
                        MessageBox.Show(Msg, "Deactivate License", MessageBoxButton.OK)
                        My.Settings.IsReg = False
                        My.Settings.License = ""
                        My.Settings.Save()
                        Me.Close()
                    Else
                        Msg = "There was a problem deactivating this license"
                        MessageBox.Show(Msg, "Deactivate License", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                End If
            Else
                ' In trial mode the flags are reset and saved before closing, so the stored state
                ' claims no license.
                My.Settings.IsReg = False
                My.Settings.License = ""

                My.Settings.Save()
                Me.Close()
            End If


        Catch ex As Exception
            ' Any exception from the library or from Save is shown as a plain message, and the
            ' window stays open.
            MsgBox(ex.Message)
        End Try
    End Sub

    Sub New()

        InitializeComponent()

        Dim wah As Double 'work area width
        Dim war As Double 'work area height

        war = SystemParameters.WorkArea.Height
        wah = SystemParameters.WorkArea.Width

        ' Centres the window horizontally and puts it 40% of the spare height from the top; for
        ' example, a 1080-high work area and a 500-high window give Top = 580 * 0.4 = 232.
        Me.Left = (wah - Me.Width) * 0.5
        Me.Top = (war - Me.Height) * 0.4

    End Sub

    Private Sub SerialText_GotFocus(sender As Object, e As RoutedEventArgs) Handles SerialText.GotFocus
        ' Empties the box on every focus, which removes the load-time hint along with anything
        ' typed earlier.
        SerialText.Text = ""
    End Sub

    Private Sub PurchaseBut_Click(sender As Object, e As RoutedEventArgs) Handles PurchaseBut.Click
        System.Diagnostics.Process.Start("https://www.vendor-store.example/get-it-now/")
    End Sub

    Private Sub RegBut_Click(sender As Object, e As RoutedEventArgs) Handles RegBut.Click
        Call ActivateProduct()
    End Sub

    Sub ActivateProduct()

        Dim inKey As String
        Dim status As Integer
        inKey = SerialText.Text

        ' The key must be accepted by SetProductKey before activation is tried. On rejection the
        ' flags are reset without saving and the window stays open for another attempt.
        status = Cryptlex.LexActivator.SetProductKey(inKey)
        If status <> Cryptlex.LexActivator.LA_OK Then
            Msg = "We're sorry, there was an error setting your product key."
            ' The numeric status is appended to the caption so the failing code is visible.
            MessageBox.Show(Msg + vbCr + "Please check your serial number and try again.", "Registration Unsuccessful " + status.ToString, MessageBoxButton.OK, MessageBoxImage.Information)
            My.Settings.IsReg = False
            My.Settings.License = ""
            Exit Sub
        End If

        ' This uses the key just set; LA_OK, 2, 3 and every other code each take their own branch
        ' below.
        status = Cryptlex.LexActivator.ActivateProduct()

        If status = Cryptlex.LexActivator.LA_OK Then
            MessageBox.Show("Registration Succeeded!" + vbCr + _
                            "Thank you for choosing VeldaTix.", "Your product is now registered", MessageBoxButton.OK)

            'get the type of license:
            Dim lt As System.Text.StringBuilder
            lt = New System.Text.StringBuilder
            ' If reading field "300" fails, License keeps its earlier value and no interval is
            ' set, but activation still counts as a success below.
            status = Cryptlex.LexActivator.GetCustomLicenseField("300", lt, 256)
            If status = Cryptlex.LexActivator.LA_OK Then
                ' The field text picks the caption and the server-check interval: "Sub" gets 30
                ' and every other value gets 0. For example, "Edu" stores the educational caption
                ' with interval 0.
                Select Case lt.ToString
                    Case "Edu"
                        My.Settings.License = "For Educational Use Only"
                        Cryptlex.LexActivator.SetDayIntervalForServerCheck(0)
                    Case "Gov"
                        My.Settings.License = "Not for Commercial Use"
                        Cryptlex.LexActivator.SetDayIntervalForServerCheck(0)
                    Case "Sub"
                        'Subscription license type
                        My.Settings.License = ""
                        Cryptlex.LexActivator.SetDayIntervalForServerCheck(30)
                    Case Else
                        My.Settings.License = ""
                        Call Cryptlex.LexActivator.SetDayIntervalForServerCheck(0)
                End Select
            End If
            ' This is set and saved whether or not the custom field could be read.
            My.Settings.IsReg = True

            My.Settings.Save()

            Me.Close()


        ElseIf status = 2 Then
            'license key has expired
            Msg = "We're sorry. This License has expired."
            MessageBox.Show(Msg + vbCr + "Please obtain a valid serial number and try again.", "Registration Unsuccessful", MessageBoxButton.OK)
            ' Expired and revoked keys reset the flags without saving and without closing the
            ' window, so the user can enter another key.
            My.Settings.IsReg = False
            My.Settings.License = ""
        ElseIf status = 3 Then
            'license key has been revoked
            Msg = "We're sorry. This License has been revoked."
            MessageBox.Show(Msg + vbCr + "Please obtain a valid serial number and try again.", "Registration Unsuccessful", MessageBoxButton.OK)
            My.Settings.IsReg = False
            My.Settings.License = ""
        Else
            Msg = "We're sorry. There was an error activating your product."
            ' Any other code is shown with its number in the caption, the same way as a
            ' key-setting failure.
            MessageBox.Show(Msg + vbCr + "Please check your serial number and try again.", "Registration Unsuccessful " + status.ToString, MessageBoxButton.OK)
            My.Settings.IsReg = False
            My.Settings.License = ""
            Exit Sub

        End If

    End Sub


End Class
