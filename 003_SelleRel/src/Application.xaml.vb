Imports System.Windows

Partial Public Class Application
    Inherits System.Windows.Application

    <STAThread()>
    Public Shared Sub Main()
        Dim splashScreen As New SplashScreen("images/culvert_splash.jpg")
        ' True makes the splash close itself once application startup finishes loading.
        splashScreen.Show(True)

        Dim app As New Application()
        app.InitializeComponent()
        app.Run()
    End Sub

    ' Application.xaml is compiled as a Page (this Main is the one start), and for such a page the
    ' markup compiler leaves IComponentConnector.InitializeComponent unjoined.
    Private Sub IComponentConnector_InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        InitializeComponent()
    End Sub

End Class
