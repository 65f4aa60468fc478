' Adds two private Single fields shared by every part of this window class.
Imports System.Deployment.Application
Imports System.Security.AccessControl
Imports C1.WPF.C1Chart
Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Both fields start at zero until assigned.
    ''' </summary>
    Dim EndCapStor As Single
    Dim EndCapLen As Single


End Class
