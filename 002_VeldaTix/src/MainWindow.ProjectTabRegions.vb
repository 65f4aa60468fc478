Imports C1.WPF.C1Chart
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "HydChannel Handlers"
#End Region

#Region "Tab-Project"
#End Region

#Region "Tab-Water Sh Cap"
#End Region

End Class
