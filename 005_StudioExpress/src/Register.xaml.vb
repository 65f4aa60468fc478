' Shows a registration window that reads the saved license state from My.Settings and routes each
' button to activation, deactivation, trial mode or a purchase page. On load, IsReg decides the
' message text, the serial box colour and which buttons are enabled. TryBut is relabelled so the
' same button deactivates when registered and picks trial mode otherwise. Register and Deactivate
' pass the trimmed serial box text to ActivateEDDProduct with a mode string, and then the window
' closes.
Imports System.Windows
Imports System.Windows.Media
''' <summary>
''' Interaction logic for Register.xaml
''' </summary>
Partial Public Class Register

    Dim status As Integer

    Public Sub New()
        InitializeComponent()
        Dim b As Double = System.Windows.SystemParameters.WorkArea.Height
        Dim c As Double = System.Windows.SystemParameters.WorkArea.Width
        ' The window is centred horizontally in the work area and placed at 40% of the spare
        ' height, so slightly above centre. For example, with a 1000x800 work area and a 400x300
        ' window, Left = 300 and Top = 200.
        Me.Left = (c - Me.Width) * 0.5
        Me.Top = (b - Me.Height) * 0.4
    End Sub

    Private Sub Register_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If My.Settings.IsReg = True Then
            Text1.Text = "This product is currently registered. To free-up this license to use on another computer, click Deactivate."
            ' With no stored key, a black prompt is shown; a stored key is shown in grey.
            If My.Settings.SerialNumber = "" Then
                SerialText.Foreground = Brushes.Black
                SerialText.Text = "(Please enter your License Key)"
            Else
                SerialText.Foreground = Brushes.Gray
                SerialText.Text = My.Settings.SerialNumber
            End If
            ' While registered, only TryBut stays active, and it acts as Deactivate.
            RegBut.IsEnabled = False
            PurchaseBut.IsEnabled = False
            TryBut.Content = "Deactivate..."
            TryBut.ToolTip = "Deactivates the license for this computer"
        Else
            Text1.Text = "You must register to unlock the full capabilities of Studio Express or continue in trial mode to evaluate the software."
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

    Private Sub TryBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TryBut.Click
        ' Because focusing the box clears it, this may be newly typed text or empty, rather than
        ' the stored key.
        Dim Entered_Serial As String = Trim(SerialText.Text)
        If My.Settings.IsReg = True Then
            Msg = "Deactivate license for this computer?"
            If MessageBox.Show(Msg, "Deactivate License", MessageBoxButton.YesNo, MessageBoxImage.Question) = System.Windows.MessageBoxResult.Yes Then
                ActivateEDDProduct("Deactivation", Entered_Serial)
            End If
        Else
            ' The window closes on every path, including when deactivation is declined.
            My.Settings.IsReg = False
            My.Settings.Save()
        End If
        Me.Close()
    End Sub

    Private Sub PurchaseBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles PurchaseBut.Click
        System.Diagnostics.Process.Start("https://www.software-vendor.example/get-it-now/")
    End Sub

    Private Sub RegBut_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RegBut.Click
        Dim Entered_Serial As String = Trim(SerialText.Text)
        ActivateEDDProduct("Activation", Entered_Serial)
        Me.Close()
    End Sub

    Private Sub SerialText_GotFocus(sender As Object, e As RoutedEventArgs) Handles SerialText.GotFocus
        ' Clearing on focus also wipes the grey stored key or the prompt.
        SerialText.Text = ""
    End Sub

End Class
