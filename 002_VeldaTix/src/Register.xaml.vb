' Runs the registration window from stored settings alone. The load handler reads IsReg and
' SerialNumber to fill the key box and label the buttons. Both action buttons pass the trimmed box
' text to ActivateEDDProduct with a mode string, then close the window without checking any
' result.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading


Public Class Register

    Private Sub Register_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If My.Settings.IsReg = True Then
            Text1.Text = "This product is currently registered. To free-up this license to use on another computer, click Deactivate."

            ' When registered, a saved serial is shown in grey; with none saved, a black prompt is
            ' shown instead, which the focus handler clears.
            If My.Settings.SerialNumber = "" Then

                SerialText.Foreground = Brushes.Black
                SerialText.Text = "(Please enter your License Key)"

            Else

                SerialText.Foreground = Brushes.Gray
                SerialText.Text = My.Settings.SerialNumber

            End If

            RegBut.IsEnabled = False
            ' Both register and purchase are disabled, so deactivation is the only action offered.
            PurchaseBut.IsEnabled = False

            TryBut.Content = "Deactivate..."
            TryBut.ToolTip = "Deactivates the license for this computer"
        Else

            Text1.Text = "You must register to unlock the full capabilities of VeldaTix or continue in trial mode to evaluate the software."
            ' The saved serial is prefilled, grey when present and black when empty.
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

        ' Deactivation receives whatever the box holds after trimming.
        Dim Serial As String = Trim(SerialText.Text)

        If My.Settings.IsReg = True Then
            Msg = "Deactivate license for this computer?"
            Dim MsgBoxResult As MessageBoxResult = MessageBox.Show(Msg, "Deactivate License", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If MsgBoxResult = MessageBoxResult.Yes Then
                ' Deactivation goes through the same routine as activation and is told apart only
                ' by the mode string.
                ActivateEDDProduct("Deactivation", Serial)
            End If
        Else

            ' register on next startup
            My.Settings.IsReg = False
            ' This handler clears and saves the flags only for the trial choice; the deactivate
            ' path leaves settings untouched here.
            My.Settings.License = ""
            My.Settings.Save()

        End If

        ' This runs on every branch, including a declined deactivation.
        Close()

    End Sub

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim screenHeight As Double
        Dim screenWidth As Double
        Dim windowHeight As Double
        Dim windowWidth As Double

        screenHeight = System.Windows.SystemParameters.WorkArea.Height
        screenWidth = System.Windows.SystemParameters.WorkArea.Width
        windowHeight = Me.Height
        windowWidth = Me.Width

        ' Change the window position
        Me.Left = (screenWidth - windowWidth) * 0.5
        ' Same placement rule as before: centred horizontally, with the top at 40% of the spare
        ' work-area height.
        Me.Top = (screenHeight - windowHeight) * 0.4

    End Sub

    Private Sub SerialText_GotFocus(sender As Object, e As RoutedEventArgs) Handles SerialText.GotFocus
        ' Clears the box on every focus, removing the prompt or the prefilled serial.
        SerialText.Text = ""
    End Sub

    Private Sub PurchaseBut_Click(sender As Object, e As RoutedEventArgs) Handles PurchaseBut.Click
        System.Diagnostics.Process.Start("https://www.vendor.example/get-it-now/")
    End Sub

    Private Sub RegBut_Click(sender As Object, e As RoutedEventArgs) Handles RegBut.Click
        Dim Serial As String = Trim(SerialText.Text)
        ActivateEDDProduct("Activation", Serial)
        ' The window closes whatever the activation outcome, since this handler checks no result.
        Close()
    End Sub

End Class
