Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits Window

End Class
