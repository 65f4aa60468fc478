Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Interop
Imports C1.WPF.C1Chart
Imports Microsoft.Win32
Imports Microsoft.Windows.Controls.Ribbon
Partial Public Class MainWindow
    Inherits Window

End Class
