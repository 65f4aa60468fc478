Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Properties"

#End Region

#Region "Homemade Events"


#End Region
End Class
