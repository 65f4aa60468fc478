Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Shapes
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class MainWindow
    Inherits Window

#Region "Ribbon"
#End Region

#Region "Status Bar"
#End Region

#Region "Tabs"
#End Region
End Class
