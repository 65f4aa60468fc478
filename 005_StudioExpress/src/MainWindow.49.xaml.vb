Imports System.Windows.Controls.Primitives
Imports System.Xml.Serialization
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports System.Windows
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports System.Windows.Controls
Imports System.Windows.Shapes

Partial Public Class MainWindow
    Inherits Window

End Class
