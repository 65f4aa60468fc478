Imports System.Deployment.Application

''' <summary>
''' The startup window is named in App.xaml through StartupUri, so this class needs no Startup
''' handler to open it.
''' </summary>
Public Class Application
    Inherits System.Windows.Application

    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.

    <System.Diagnostics.DebuggerHidden()> _
    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            ' Builds a new AssemblyInfo on every read, describing the assembly that contains this
            ' class.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
