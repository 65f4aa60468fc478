' Adds private fields to the window's partial class, holding Single and Double coordinate values,
' bounds, offsets and deltas, two Boolean mode flags, a label string and a stored WPF hit-test
' result.
Imports Microsoft.Windows.Controls
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits Window

#Region "Members"
    ''' <summary>
    ''' These are Single while the bound fields below are Double, so Visual Basic widens any
    ''' arithmetic mixing the two to Double.
    ''' </summary>
    Private TotalX, TotalY As Single
    Private xMax3, xMin3, yMax3, yMin3 As Double
    Private Clx, Cly As Single
    Private IsPanningSurface As Boolean
    Private IsEditingSurface As Boolean
    Private YZero As Single
    Private XZero As Single
    Private MaxXSurf As Single
    Private InLabel As String
    Private Dx As Double
    Private Dy As Double
    Private OrigxMin, OrigxMax, OrigyMin, OrigyMax As Double
    Private StartX, StartY As Double
    Private EndX, EndY As Double
    Private MaxX, MaxY, MinX, MinY As Double
    Private result As System.Windows.Media.HitTestResult
#End Region

End Class
