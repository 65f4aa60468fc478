Imports System
Imports System.Windows

'''<summary>
'''Application
'''</summary>
Partial Public Class Application
    Inherits System.Windows.Application

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent()

        Me.StartupUri = New System.Uri("MainWindow.xaml", System.UriKind.Relative)

    End Sub

    '''<summary>
    '''Application Entry Point.
    '''</summary>
    <System.STAThreadAttribute()> _
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Shared Sub Main()
        Dim splash As New SplashScreen("images/splash.png")
        splash.Show(True)
        Dim app As VeldaTix.Application = New VeldaTix.Application()
        app.InitializeComponent()
        app.Run()
    End Sub
End Class
