' Stand-in for the outside chart library C1.WPF.C1Chart.4 (not served): the data, view,
' axis, legend and action types of a chart, holding what the programs set on them.
Imports System.Collections.ObjectModel
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml", "C1.WPF.C1Chart")>
<Assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml/chart", "C1.WPF.C1Chart")>
<Assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml/c1chart", "C1.WPF.C1Chart")>
<Assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2007/xaml/chart", "C1.WPF.C1Chart")>

Namespace C1.WPF.C1Chart

    Public Enum ChartType
        Line
        LineSymbols
        LineXY
        Area
        AreaLine
        Spline
        XYPlot
        XYStep
        Scatter
        ScatterLine
    End Enum

    Public Enum ColorGeneration
        [Default]
        Standard
        Office
        GrayScale
        Apex
        Aspect
        Civic
        Concourse
        Equity
        Flow
    End Enum

    Public Enum AxisType
        X
        Y
    End Enum

    Public Enum AxisPosition
        Near
        Far
    End Enum

    Public Enum SeriesDisplay
        SkipNaN
        ShowNaNGap
    End Enum

    Public Enum LegendPosition
        Right
        Left
        Top
        Bottom
        Custom
    End Enum

    ''' <summary>Maps a value of the main axis to a dependent axis.</summary>
    Public Delegate Function AxisConverter(value As Double) As Double

    Public Class Axis
        Inherits FrameworkElement

        Public Property Title As Object
        ''' <summary>The axis' lower end; a number fixes it, NaN leaves it to the data.</summary>
        Public Property Min As Double = Double.NaN
        Public Property Max As Double = Double.NaN

        ''' <summary>True takes the lower end from the data again.</summary>
        Public Property AutoMin As Boolean
            Get
                Return Double.IsNaN(Min)
            End Get
            Set(value As Boolean)
                If value Then Min = Double.NaN
            End Set
        End Property

        Public Property AutoMax As Boolean
            Get
                Return Double.IsNaN(Max)
            End Get
            Set(value As Boolean)
                If value Then Max = Double.NaN
            End Set
        End Property
        Public Property MinScale As Double
        Public Property Scale As Double = 1
        Public Property Value As Double
        ''' <summary>
        ''' The units, grid strokes and tick heights are only held in this stub and nothing draws
        ''' grid lines or ticks, whereas the library's axis draws them when they are set.
        ''' </summary>
        Public Property MajorUnit As Double = Double.NaN
        Public Property MinorUnit As Double = Double.NaN
        Public Property MajorGridStroke As Brush
        Public Property MajorGridStrokeDashes As DoubleCollection
        Public Property MinorGridStroke As Brush
        Public Property MinorGridStrokeThickness As Double
        Public Property MajorTickHeight As Double
        Public Property MinorTickHeight As Double
        Public Property LogBase As Double = Double.NaN
        Public Property AxisType As AxisType
        Public Property Position As AxisPosition
        Public Property IsDependent As Boolean
        Public Property DependentAxisConverter As AxisConverter
        Public Property IsTime As Boolean
        ''' <summary>
        ''' The scroll bar is never placed on the chart or tied to Min, Max or Scale here, whereas
        ''' the library's AxisScrollBar scrolls and zooms its axis.
        ''' </summary>
        Public Property ScrollBar As Object = New AxisScrollBar
    End Class

    ''' <summary>The scroll bar that an axis carries.</summary>
    Public Class AxisScrollBar
        Inherits Global.System.Windows.Controls.Primitives.ScrollBar
    End Class

    Public Class ChartView
        Public Property AxisX As New Axis With {.AxisType = AxisType.X}
        Public Property AxisY As New Axis With {.AxisType = AxisType.Y}
        Public ReadOnly Property Axes As New ObservableCollection(Of Axis)
        Public Property Margin As Thickness
        Public Property MarginAuto As Boolean = True
    End Class

    Public Class DataSeries
        Inherits DependencyObject

        Public Property Label As String
        Public Property ValuesSource As IEnumerable
        Public Property ConnectionStroke As Brush
        Public Property ConnectionStrokeThickness As Double = 1
        Public Property ConnectionStrokeDashes As DoubleCollection
        Public Property ConnectionFill As Brush
        Public Property Display As SeriesDisplay
        Public Property AxisY As String
    End Class

    Public Class XYDataSeries
        Inherits DataSeries

        Public Property XValuesSource As IEnumerable
    End Class

    Public Class ChartData
        Public ReadOnly Property Children As New ObservableCollection(Of DataSeries)
    End Class

    Public Class C1ChartLegend
        Inherits ContentControl

        Public Property Orientation As Orientation = Orientation.Vertical
        Public Property Position As LegendPosition
        Public Property Dock As Dock = Dock.Right
        Public Property Offset As Point

        Public Property Visible As Boolean
            Get
                Return Visibility = Visibility.Visible
            End Get
            Set(value As Boolean)
                Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
            End Set
        End Property

        Public Property ItemBrushSize As Size
        Public Property ItemStroke As Brush
        Public Property ItemStrokeThickness As Double
    End Class

    ''' <summary>The title above a chart.</summary>
    Public Class ChartHeader
        Inherits ContentControl

        Public Property Visible As Boolean
            Get
                Return Visibility = Visibility.Visible
            End Get
            Set(value As Boolean)
                Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
            End Set
        End Property
    End Class

    ''' <summary>The note below a chart.</summary>
    Public Class ChartFooter
        Inherits ContentControl

        Public Property Visible As Boolean
            Get
                Return Visibility = Visibility.Visible
            End Get
            Set(value As Boolean)
                Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
            End Set
        End Property
    End Class

    ''' <summary>A mouse action the user can take on a chart (zoom, pan).</summary>
    Public MustInherit Class ChartAction
    End Class

    ''' <summary>
    ''' ZoomAction and TranslateAction carry no behaviour here, and the chart only raises
    ''' ActionEnter and ActionLeave on mouse enter and leave while actions are listed, whereas in
    ''' the library they zoom and pan the plot with the mouse.
    ''' </summary>
    Public Class ZoomAction
        Inherits ChartAction
    End Class

    Public Class TranslateAction
        Inherits ChartAction
    End Class

    Public NotInheritable Class LineAreaOptions
        Public Shared ReadOnly OptimizationRadiusProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("OptimizationRadius", GetType(Double), GetType(LineAreaOptions), New PropertyMetadata(Double.NaN))

        Public Shared Sub SetOptimizationRadius(element As DependencyObject, value As Double)
            element.SetValue(OptimizationRadiusProperty, value)
        End Sub
    End Class

End Namespace
