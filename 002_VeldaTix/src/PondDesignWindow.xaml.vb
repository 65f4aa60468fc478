Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class PondDesignWindow
    Inherits Window
    Implements Global.System.Windows.Markup.IComponentConnector

#Region "Declarations"

    Dim ChChartSubTitle As String
    ''' <summary>
    ''' Double fields start at 0.0. If a range is read before it is set, max minus min is zero, and
    ''' dividing by it gives Infinity or NaN rather than an exception.
    ''' </summary>
    Private OrigxMin As Double
    Private OrigxMax As Double
    Private OrigyMin As Double
    Private OrigyMax As Double
    ''' <summary>
    ''' A hit test yields a PointHitTestResult or a GeometryHitTestResult and must be cast to the
    ''' matching type. VisualTreeHelper.HitTest returns Nothing when nothing is hit, so check this
    ''' field before using it.
    ''' </summary>
    Private result As HitTestResult
    Dim AddThis As Single
    Dim TotalX As Single
    Dim TotalY As Single
    Dim TotalYd As Single
    Dim CenterY As Single

    Private aData As String
    Private Hover As Boolean

#End Region

    ''' <summary>
    ''' A WithEvents field of the window's own type. Handles clauses on it bind to whichever
    ''' instance is assigned and move when the field is reassigned.
    ''' </summary>
    Friend WithEvents PondWindow As PondDesignWindow

    Friend WithEvents MenuExit As Global.Microsoft.Windows.Controls.Ribbon.RibbonButton

    Friend WithEvents Home As Global.Microsoft.Windows.Controls.Ribbon.RibbonTab

    Friend WithEvents groupy As Global.Microsoft.Windows.Controls.Ribbon.RibbonGroup

    Friend WithEvents btnPrint As Global.Microsoft.Windows.Controls.Ribbon.RibbonButton

    Friend WithEvents btnHelp As Global.Microsoft.Windows.Controls.Ribbon.RibbonButton

    Friend WithEvents Step1 As Global.System.Windows.Controls.TabItem

    Friend WithEvents Border1 As Global.System.Windows.Controls.Border

    Friend WithEvents EstStorClearBut As Global.System.Windows.Controls.Button

    Friend WithEvents EDClearBut As Global.System.Windows.Controls.Button

    Friend WithEvents EDApplyBut As Global.System.Windows.Controls.Button

    Friend WithEvents NextStep2But As Global.System.Windows.Controls.Button

    Friend WithEvents MenuSaveEstStor As Global.System.Windows.Controls.MenuItem

    Friend WithEvents EstStorLegend As Global.C1.WPF.C1Chart.C1ChartLegend

    Friend WithEvents StackPanelIndex As Global.System.Windows.Controls.StackPanel

End Class
