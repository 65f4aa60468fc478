''' <summary>
''' Shows a splash image, then creates this WPF application, sets its start window to
''' MainWindow.xaml and runs it until shutdown.
''' </summary>
Public Class Application
    Inherits System.Windows.Application

    Public Sub New()
    End Sub

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <System.Diagnostics.DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>
    Public Sub InitializeComponent()
        Me.StartupUri = New System.Uri("MainWindow.xaml", System.UriKind.Relative)
    End Sub

    ''' <summary>
    ''' WPF requires the UI thread to be a single-threaded apartment.
    ''' </summary>
    <System.STAThreadAttribute()>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>
    Public Shared Sub Main()
        Dim app = New System.Windows.SplashScreen("images/channelstudiosplash.png")
        ' True makes the splash close itself once the application finishes loading.
        app.Show(True)

        Dim wpfApp = New Application()
        ' Sets StartupUri before Run, so that the main window opens.
        wpfApp.InitializeComponent()

        wpfApp.Run()
    End Sub
End Class
