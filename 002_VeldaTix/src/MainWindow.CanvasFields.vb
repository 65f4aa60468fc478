Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports Microsoft.Windows.Controls.Ribbon
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region " Class level variables "

    ' License vars

    Private GridLableFlow, GridLableTime As Label

    ''' <summary>
    ''' A WPF element can have only one parent at a time. Adding this single Image, or the Label
    ''' fields, to a second panel's Children before removing it from the first throws an exception.
    ''' </summary>
    Private HydroImage As Image
    Private result As HitTestResult

    Private IconLabel As Label

    ' Used for selectors and drawing elements on main canvas
    Private RectOffsetX, RectOffsetY As Double

    ' Used for moving elements on main canvas
    Private OffsetX, OffsetY As Double
    Private HitImageName As String

    ''' <summary>
    ''' These start at 0, like every Integer field, and nothing in their declaration marks them as
    ''' unset. Code that reads them before assignment cannot tell 0 apart from a real value.
    ''' </summary>
    Private FromHyd As Integer
    Private ToHyd As Integer
    Private MIndex As Integer

    ' Icon image objects

    ' Copy/paste vars
    Private HnoTemp As Integer
    Private CopyHyd As Integer

    ' Accessing layers in canvas

#End Region



End Class
