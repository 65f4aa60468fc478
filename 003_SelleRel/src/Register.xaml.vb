Imports System.Windows
Imports System.Windows.Media
''' <summary>
''' The licence dialog: registers, deactivates or leaves the program in trial mode through
''' My.Settings.IsReg/SerialNumber and MainMod.ActivateEDDProduct (written on the model of the
''' other programs' Register).
''' </summary>
Partial Public Class Register

    Public Sub New()
        InitializeComponent()
        ' Centres the dialog horizontally in the work area and places it 40% of the spare height
        ' down; for example, a 1000-wide area and a 400-wide dialog give Left = 300.
        Me.Left = (SystemParameters.WorkArea.Width - Me.Width) * 0.5
        Me.Top = (SystemParameters.WorkArea.Height - Me.Height) * 0.4
    End Sub

    Private Sub Register_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        SerialText.Text = My.Settings.SerialNumber
        ' The saved serial is shown in gray, and black is used only when the box is empty.
        SerialText.Foreground = If(SerialText.Text = "", Brushes.Black, Brushes.Gray)
        ' When registered, only TryBut stays useful, and it is relabelled to act as Deactivate.
        If My.Settings.IsReg = True Then
            Text1.Text = "This product is currently registered. To free-up this license to use on another computer, click Deactivate."
            RegBut.IsEnabled = False
            PurchaseBut.IsEnabled = False
            TryBut.Content = "Deactivate..."
            TryBut.ToolTip = "Deactivates the license for this computer"
        Else
            Text1.Text = "You must register to unlock the full capabilities of this program or continue in trial mode to evaluate the software."
            PurchaseBut.ToolTip = "Purchase a License Key online"
            TryBut.ToolTip = "Use software in trial mode"
        End If
    End Sub

    ''' <summary>
    ''' TryBut has two roles: in trial mode it just closes the dialog, and when registered it asks
    ''' before deactivating.
    ''' </summary>
    Private Sub TryBut_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles TryBut.Click
        If My.Settings.IsReg = True Then
            Msg = "Deactivate license for this computer?"
            If MessageBox.Show(Msg, "Deactivate License", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                ' Trim drops leading and trailing spaces from whatever the box holds at this
                ' moment.
                ActivateEDDProduct("Deactivation", Trim(SerialText.Text))
            End If
        End If
        Me.Close()
    End Sub

    Private Sub PurchaseBut_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles PurchaseBut.Click
        ' Opens the purchase page through the shell, and the dialog stays open.
        Process.Start("https://www.vendor.example/get-it-now/")
    End Sub

    Private Sub RegBut_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RegBut.Click
        ' The dialog closes after the call, whatever ActivateEDDProduct does.
        ActivateEDDProduct("Activation", Trim(SerialText.Text))
        Me.Close()
    End Sub

    Private Sub SerialText_GotFocus(sender As Object, e As RoutedEventArgs) Handles SerialText.GotFocus
        ' Any focus empties the box, including a saved serial loaded in Register_Loaded.
        SerialText.Text = ""
        SerialText.Foreground = Brushes.Black
    End Sub

End Class
