Imports System.Math
Imports System.IO
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region "Variables"

    ''' <summary>
    ''' When True, DrawUGLayout draws the Section link light gray and the Plan link darker.
    ''' </summary>
    Private SectionView As Boolean

    ''' <summary>
    ''' These are the layout view bounds in feet. DrawUGLayout recomputes them unless IsEditingUGLay
    ''' is set, and pads them to the canvas aspect ratio.
    ''' </summary>
    Private xMaxC As Double
    Private xMinC As Double
    Private yMaxC As Double
    Private yMinC As Double

#End Region


End Class
