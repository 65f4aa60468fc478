''' <summary>
''' The startup window is set by StartupUri in Application.xaml, not here.
''' </summary>
Class Application

    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.

End Class
