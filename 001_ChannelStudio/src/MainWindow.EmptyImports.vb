Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports Microsoft.Windows.Controls
Imports System.Windows
Imports System.Net.WebRequestMethods
Imports System.Windows.Automation

Partial Public Class MainWindow
    Inherits System.Windows.Window























































End Class
