Imports C1.WPF.FlexGrid
Imports System.Windows.Markup
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits Window

End Class
