Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Imports System.Windows.Media
Imports System.Windows.Markup
Imports C1.WPF.C1Chart.Extended

Partial Public Class WindowIDF
    Inherits Window

#Region "Initialization"
    ''' <summary>
    ''' Starts False for every new window instance.
    ''' </summary>
    Private FinishMe As Boolean = False


#End Region

    ''' <summary>
    ''' Starts at zero for each window until something assigns it.
    ''' </summary>
    Private StormChartStyle As Integer = 0


#Region "Controls"
    ''' <summary>
    ''' WithEvents lets Handles clauses attach to this combo box's events; the field initializer
    ''' creates the box when the window is constructed.
    ''' </summary>
    Private WithEvents StateRegionBox As New ComboBox
#End Region
End Class
