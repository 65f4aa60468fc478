Imports Microsoft.Windows.Controls.Ribbon
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports System.Windows.Annotations
Imports System.Windows.Annotations.Storage
Imports System.Windows


''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow
    Inherits System.Windows.Window

    REM private delegate to use when updating progressbar
    Private Delegate Sub UpdateProgressBarDelegate(
    ByVal dp As System.Windows.DependencyProperty, ByVal value As Object)

End Class
