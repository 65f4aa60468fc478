Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window

End Class
