Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Windows.Controls.Primitives
Imports Microsoft.Win32
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows

Partial Public Class WindowIDF
    Inherits System.Windows.Window

End Class
