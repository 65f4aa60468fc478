''' <summary>
''' Provides the running assembly's metadata, building a new AssemblyInfo from the executing
''' assembly on each read.
''' </summary>
Public Class Application

    Friend ReadOnly Property Info() As ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
