' A WPF window that lets the user activate a license, deactivate it, or continue in trial mode. On
' load it reads the saved IsReg setting to choose between two layouts. In the registered layout,
' activation and purchase are disabled and the trial button becomes Deactivate. TryBut_Click
' branches on the same saved flag, so its action always matches the layout. Activation and
' deactivation pass the trimmed key to ActivateEDDProduct with a mode string, and every handler
' except purchase closes the window.
Imports System.Windows
Public Class Register

    Private Sub TryBut_Click(sender As Object, e As RoutedEventArgs) Handles TryBut.Click
        Dim aKey As String = Trim(SerialText.Text)
        ' The branch follows the stored flag rather than the button caption, which Register_Loaded
        ' set from that same flag.
        If My.Settings.IsReg = True Then
            Msg = "Deactivate license for this computer?"
            Dim messageBoxResult As MessageBoxResult = MessageBox.Show(Msg, "Deactivate License", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If messageBoxResult = MessageBoxResult.Yes Then
                ActivateEDDProduct("Deactivation", aKey)
            End If
        Else
            ' Trial mode clears the flag and license string and saves them at once, so the
            ' unregistered state persists after the window closes.
            My.Settings.IsReg = False
            My.Settings.License = ""
            My.Settings.Save()
        End If

        Me.Close()
    End Sub


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim screenHeight As Double = System.Windows.SystemParameters.WorkArea.Height
        Dim screenWidth As Double = System.Windows.SystemParameters.WorkArea.Width
        ' For example, a 1000-high work area and a 400-high window give Top = (1000 - 400) * 0.4 =
        ' 240, which places the window slightly above centre.
        Me.Left = (screenWidth - Me.Width) * 0.5
        Me.Top = (screenHeight - Me.Height) * 0.4
    End Sub


    Private Sub PurchaseBut_Click(sender As Object, e As RoutedEventArgs) Handles PurchaseBut.Click
        Dim webAddress As String = "https://www.vendor.example/get-it-now/"
        Process.Start(webAddress)
    End Sub

    Private Sub RegBut_Click(sender As Object, e As RoutedEventArgs) Handles RegBut.Click
        ' Trim strips surrounding spaces, for example from a pasted key, before activation.
        Dim aKey As String = Trim(SerialText.Text)
        ActivateEDDProduct("Activation", aKey)
        Me.Close()
    End Sub

    Private Sub Register_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If My.Settings.IsReg = True Then
            Text1.Text = "This product is currently registered. To free-up this license to use on another computer, click Deactivate."
            If My.Settings.SerialNumber = "" Then
                SerialText.Foreground = System.Windows.Media.Brushes.Black
                SerialText.Text = "(Please enter your License Key)"
            Else
                SerialText.Foreground = System.Windows.Media.Brushes.Gray
                SerialText.Text = My.Settings.SerialNumber
            End If
            RegBut.IsEnabled = False
            PurchaseBut.IsEnabled = False
            TryBut.Content = "Deactivate..."
            TryBut.ToolTip = "Deactivates the license for this computer"
        Else
            Text1.Text = "You must register to unlock the full capabilities of Channel Studio or continue in trial mode to evaluate the software."
            SerialText.Text = My.Settings.SerialNumber
            If SerialText.Text = "" Then
                SerialText.Foreground = System.Windows.Media.Brushes.Black
            Else
                SerialText.Foreground = System.Windows.Media.Brushes.Gray
            End If
            RegBut.IsEnabled = True
            PurchaseBut.IsEnabled = True
            PurchaseBut.Content = "Purchase now..."
            PurchaseBut.ToolTip = "Purchase a License Key online"
            TryBut.Content = "Use Trial"
            TryBut.ToolTip = "Use software in trial mode"
        End If

    End Sub

    Private Sub SerialText_GotFocus(sender As Object, e As RoutedEventArgs) Handles SerialText.GotFocus
        ' Entering the box always empties it, so any placeholder or stored serial is discarded and
        ' the key must be typed again.
        SerialText.Text = ""
    End Sub
End Class
