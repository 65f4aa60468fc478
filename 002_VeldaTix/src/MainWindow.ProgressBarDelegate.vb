' Adds to MainWindow a private delegate type taking a dependency property and a value.
Option Strict Off
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports C1.WPF

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Matches DependencyObject.SetValue's signature, so that method can be bound to it.
    ''' </summary>
    Private Delegate Sub UpdateProgressBarDelegate(ByVal dp As System.Windows.DependencyProperty, ByVal value As Object)

End Class
