' Registration window that shows the license state held in My.Settings and lets the user activate,
' deactivate, buy online or continue in trial. The Loaded handler sets the text and buttons from
' IsReg. The click handlers act on the trimmed key box and then close the window. The Closed
' handler sets Max from whatever IsReg holds at that moment, so it sees the result of any
' activation or deactivation done first.
Imports System.Deployment.Application
Imports System.Windows
Imports System.Windows.Media
Imports C1.WPF.FlexGrid

Class Register
    Private Sub Register_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If My.Settings.IsReg = True Then
            Text1.Text = "This product is currently registered. To free-up this license to use on another computer, click Deactivate."
            If My.Settings.SerialNumber = "" Then
                SerialText.Foreground = Brushes.Black
                SerialText.Text = "(Please enter your License Key)"
            Else
                ' A stored key is shown in gray, while an empty box uses black.
                SerialText.Foreground = Brushes.Gray
                SerialText.Text = My.Settings.SerialNumber
            End If
            RegBut.IsEnabled = False
            PurchaseBut.IsEnabled = False
            TryBut.Content = "Deactivate..."
            TryBut.ToolTip = "Deactivates the license for this computer"
        Else
            Text1.Text = "You must register to unlock the full capabilities of Stormwater Studio or continue in trial mode to evaluate the software."
            SerialText.Text = My.Settings.SerialNumber
            If SerialText.Text = "" Then
                SerialText.Foreground = Brushes.Black
            Else
                SerialText.Foreground = Brushes.Gray
            End If
            RegBut.IsEnabled = True
            PurchaseBut.IsEnabled = True
            PurchaseBut.Content = "Purchase now..."
            PurchaseBut.ToolTip = "Purchase a License Key online"
            TryBut.Content = "Use Trial"
            TryBut.ToolTip = "Use software in trial mode"
        End If

    End Sub

    Private Sub TryBut_Click(sender As Object, e As RoutedEventArgs) Handles TryBut.Click
        Dim SerialNo As String
        SerialNo = Trim(SerialText.Text)

        ' The same button deactivates when registered, asking for confirmation first. Answering No
        ' still closes the window.
        If My.Settings.IsReg = True Then
            Msg = "Deactivate license for this computer?"
            If MessageBox.Show(Msg, "Deactivate License", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                ActivateEDDProduct("Deactivation", SerialNo)
            End If
        Else
            'trial mode
            My.Settings.IsReg = False
            ' Trial mode only saves IsReg as False; nothing is sent for activation.
            My.Settings.Save()
        End If

        Me.Close()

    End Sub

    Private Sub Register_Closed(sender As Object, e As EventArgs) Handles Me.Closed

        'set max analyses
        If My.Settings.IsReg = False Then
            Max = 20
        Else
            Max = 200
        End If

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'set the window location
        Dim screenHeight = SystemParameters.WorkArea.Height
        Dim screenWidth = SystemParameters.WorkArea.Width
        Dim windowHeight = Me.Width
        Dim windowWidth = Me.Height
        ' The window is centred horizontally, with 40% of the spare height above it. For example,
        ' a 1000-high work area and a 400-high window give Top = (1000 - 400) * 0.4 = 240.
        Me.Left = (screenWidth - windowHeight) * 0.5
        Me.Top = (screenHeight - windowWidth) * 0.4

    End Sub

    Private Sub SerialText_GotFocus(sender As Object, e As RoutedEventArgs) Handles SerialText.GotFocus
        ' Any focus clears the box, including a stored key, so Activate sends only what was typed
        ' afterwards.
        SerialText.Text = ""
    End Sub

    Private Sub PurchaseBut_Click(sender As Object, e As RoutedEventArgs) Handles PurchaseBut.Click

        System.Diagnostics.Process.Start("https://www.vendor.example/get-it-now/")

    End Sub

    Private Sub RegBut_Click(sender As Object, e As RoutedEventArgs) Handles RegBut.Click

        Dim SerialNo As String
        SerialNo = Trim(SerialText.Text)
        ActivateEDDProduct("Activation", SerialNo)

        ' The window closes whatever the activation outcome, and Register_Closed then reads IsReg.
        Me.Close()

    End Sub
End Class
