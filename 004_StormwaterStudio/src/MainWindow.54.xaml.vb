Imports C1.WPF.FlexGrid
Imports System.Deployment.Application
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class MainWindow
    Inherits System.Windows.Window


End Class
