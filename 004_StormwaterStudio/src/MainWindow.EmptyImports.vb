Imports System

Partial Public Class MainWindow
    Inherits System.Windows.Window

End Class
