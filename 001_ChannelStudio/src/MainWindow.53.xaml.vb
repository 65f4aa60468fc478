Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow

    Inherits System.Windows.Window

End Class
