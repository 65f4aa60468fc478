Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

#Region "Ribbon Components"

#End Region
End Class
