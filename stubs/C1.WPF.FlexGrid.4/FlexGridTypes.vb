' Stand-in for the outside grid library C1.WPF.FlexGrid.4 (not served): rows, columns,
' cell ranges, event arguments and enums, written from the programs' calls.
Imports System.Collections.ObjectModel
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml", "C1.WPF.FlexGrid")>
<Assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml/flexgrid", "C1.WPF.FlexGrid")>
<Assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml/grid", "C1.WPF.FlexGrid")>
<Assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml/c1", "C1.WPF.FlexGrid")>

Namespace C1.WPF.FlexGrid

    Public Enum AllowMerging
        None
        Cells
        ColumnHeaders
        RowHeaders
        AllHeaders
        All
    End Enum

    Public Enum SelectionMode
        None
        Cell
        CellRange
        Row
        RowRange
        ListBox
        MultiRange
    End Enum

    Public Enum GridLinesVisibility
        None
        Horizontal
        Vertical
        All
    End Enum

    Public Enum HeadersVisibility
        None
        Column
        Row
        All
    End Enum

    Public Enum FileFormat
        Csv
        Text
        Html
    End Enum

    Public Enum ScrollBars
        None
        Horizontal
        Vertical
        Both
        Automatic
    End Enum

    Public Enum CellType
        None
        Cell
        ColumnHeader
        RowHeader
        TopLeft
    End Enum

    Public Enum AllowDragging
        None
        Columns
        Rows
        AllRows
        Both
    End Enum

    Public Enum AllowResizing
        None
        Columns
        Rows
        Both
    End Enum

    ''' <summary>A block of cells: Row/Column is the anchor, Row2/Column2 the other corner.</summary>
    Public Structure CellRange
        Public Row As Integer
        Public Column As Integer
        Public Row2 As Integer
        Public Column2 As Integer

        Public Sub New(row As Integer, column As Integer)
            Me.New(row, column, row, column)
        End Sub

        Public Sub New(row As Integer, column As Integer, row2 As Integer, column2 As Integer)
            Me.Row = row : Me.Column = column : Me.Row2 = row2 : Me.Column2 = column2
        End Sub

        Public ReadOnly Property TopRow As Integer
            Get
                Return Math.Min(Row, Row2)
            End Get
        End Property

        Public ReadOnly Property BottomRow As Integer
            Get
                Return Math.Max(Row, Row2)
            End Get
        End Property

        Public ReadOnly Property LeftColumn As Integer
            Get
                Return Math.Min(Column, Column2)
            End Get
        End Property

        Public ReadOnly Property RightColumn As Integer
            Get
                Return Math.Max(Column, Column2)
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Row >= 0 AndAlso Column >= 0 AndAlso Row2 >= 0 AndAlso Column2 >= 0
            End Get
        End Property

        Public Function Contains(r As Integer, c As Integer) As Boolean
            Return IsValid AndAlso r >= TopRow AndAlso r <= BottomRow AndAlso c >= LeftColumn AndAlso c <= RightColumn
        End Function
    End Structure

    Public Class CellRangeEventArgs
        Inherits EventArgs

        Public Sub New(panel As GridPanel, range As CellRange)
            Me.Panel = panel
            Me.CellRange = range
        End Sub

        Public ReadOnly Property Panel As GridPanel
        Public ReadOnly Property CellRange As CellRange
        Public Property Cancel As Boolean

        Public ReadOnly Property Row As Integer
            Get
                Return CellRange.Row
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return CellRange.Column
            End Get
        End Property
    End Class

    Public Class CellEditEventArgs
        Inherits CellRangeEventArgs

        Public Sub New(panel As GridPanel, range As CellRange)
            MyBase.New(panel, range)
        End Sub
    End Class

    ''' <summary>What rows and columns share; a change redraws the grid.</summary>
    <RuntimeNameProperty("Name")>
    Public MustInherit Class RowCol
        Friend List As IList
        Private _visible As Boolean = True
        Private _readOnly As Boolean
        Private _align As HorizontalAlignment?
        Private _background As Brush
        Private _foreground As Brush
        Private _fontFamily As FontFamily
        Private _fontWeight As FontWeight = FontWeights.Normal
        Private _merge As Boolean
        Private _selected As Boolean
        Private _headerAlign As HorizontalAlignment?

        Public Property Name As String

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : Changed()
            End Set
        End Property

        Public Property IsReadOnly As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value
            End Set
        End Property

        Public Property HorizontalAlignment As HorizontalAlignment
            Get
                Return If(_align, HorizontalAlignment.Left)
            End Get
            Set(value As HorizontalAlignment)
                _align = value : Changed()
            End Set
        End Property

        Public Property HeaderHorizontalAlignment As HorizontalAlignment
            Get
                Return If(_headerAlign, If(AlignmentSet, HorizontalAlignment.Center))
            End Get
            Set(value As HorizontalAlignment)
                _headerAlign = value : Changed()
            End Set
        End Property

        Public Property HeaderFontFamily As FontFamily

        ''' <summary>The alignment, or Nothing when none was set.</summary>
        Friend ReadOnly Property AlignmentSet As HorizontalAlignment?
            Get
                Return _align
            End Get
        End Property

        Public Property Background As Brush
            Get
                Return _background
            End Get
            Set(value As Brush)
                _background = value : Changed()
            End Set
        End Property

        Public Property Foreground As Brush
            Get
                Return _foreground
            End Get
            Set(value As Brush)
                _foreground = value : Changed()
            End Set
        End Property

        Public Property FontFamily As FontFamily
            Get
                Return _fontFamily
            End Get
            Set(value As FontFamily)
                _fontFamily = value : Changed()
            End Set
        End Property

        Public Property FontWeight As FontWeight
            Get
                Return _fontWeight
            End Get
            Set(value As FontWeight)
                _fontWeight = value : Changed()
            End Set
        End Property

        Public Property AllowMerging As Boolean
            Get
                Return _merge
            End Get
            Set(value As Boolean)
                _merge = value : Changed()
            End Set
        End Property

        Public Property Selected As Boolean
            Get
                Return _selected
            End Get
            Set(value As Boolean)
                _selected = value : Changed()
            End Set
        End Property

        ''' <summary>Position in its collection, -1 when in none.</summary>
        Public ReadOnly Property Index As Integer
            Get
                Return If(List Is Nothing, -1, List.IndexOf(Me))
            End Get
        End Property

        Protected Sub Changed()
            Dim owner = TryCast(List, IRowColOwner)
            If owner IsNot Nothing Then owner.Changed()
        End Sub
    End Class

    Friend Interface IRowColOwner
        Sub Changed()
    End Interface

    Public Class Row
        Inherits RowCol
        Private _height As Double = -1
        ' The row's cell values, one per column of whichever panel the column belongs to.
        Friend ReadOnly Values As New Dictionary(Of Column, Object)

        ''' <summary>Height in pixels; a negative value means the grid's default.</summary>
        Public Property Height As Double
            Get
                Return _height
            End Get
            Set(value As Double)
                _height = value : Changed()
            End Set
        End Property

        Public Property Visibility As Visibility
            Get
                Return If(Visible, Visibility.Visible, Visibility.Collapsed)
            End Get
            Set(value As Visibility)
                Visible = (value = Visibility.Visible)
            End Set
        End Property
    End Class

    ''' <summary>A heading row; collapsing it hides the rows below it up to the next GroupRow.</summary>
    Public Class GroupRow
        Inherits Row
        Private _collapsed As Boolean

        Public Property IsCollapsed As Boolean
            Get
                Return _collapsed
            End Get
            Set(value As Boolean)
                _collapsed = value : Changed()
            End Set
        End Property
    End Class

    Public Class Column
        Inherits RowCol
        Private _width As GridLength = New GridLength(1, GridUnitType.Auto)
        Private _minWidth As Double
        Private _maxWidth As Double = Double.PositiveInfinity
        Private _header As Object

        ''' <summary>A GridLength, or a number of pixels, as some callers set it.</summary>
        <ComponentModel.TypeConverter(GetType(GridLengthConverter))>
        Public Property Width As Object
            Get
                Return _width
            End Get
            Set(value As Object)
                ' Unlike the library, where Column.Width is a GridLength, this stub takes any
                ' object. A GridLength is kept as it is. Any other value goes through CDbl and
                ' becomes a pixel width, so a value that cannot be converted to a number throws
                ' here.
                _width = If(TypeOf value Is GridLength, DirectCast(value, GridLength), New GridLength(CDbl(value)))
                Changed()
            End Set
        End Property

        Friend ReadOnly Property WidthLength As GridLength
            Get
                Return _width
            End Get
        End Property

        Public Property MinWidth As Double
            Get
                Return _minWidth
            End Get
            Set(value As Double)
                _minWidth = value : Changed()
            End Set
        End Property

        Public Property MaxWidth As Double
            Get
                Return _maxWidth
            End Get
            Set(value As Double)
                _maxWidth = value : Changed()
            End Set
        End Property

        Public Property Header As Object
            Get
                Return _header
            End Get
            Set(value As Object)
                _header = value : Changed()
            End Set
        End Property

        Public Property ColumnName As String
        Public Property Format As String

    End Class

    Public Class RowColCollection(Of T As RowCol)
        Inherits ObservableCollection(Of T)
        Implements IRowColOwner

        Friend Event ItemChanged As EventHandler

        ''' <summary>How many leading items stay in view when scrolling.</summary>
        Public Property Frozen As Integer

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            item.List = Me
            MyBase.InsertItem(index, item)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            Items(index).List = Nothing
            item.List = Me
            MyBase.SetItem(index, item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Items(index).List = Nothing
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each x In Items
                x.List = Nothing
            Next
            MyBase.ClearItems()
        End Sub

        Private Sub Changed() Implements IRowColOwner.Changed
            RaiseEvent ItemChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RowCollection
        Inherits RowColCollection(Of Row)
        Friend Owner As C1FlexGrid

        ''' <summary>The rows whose Selected flag is set or that the grid's selection spans; Clear unsets the flags.</summary>
        Public ReadOnly Property Selected As SelectedRows
            Get
                Return New SelectedRows(Me)
            End Get
        End Property
    End Class

    Public Class SelectedRows
        Implements IEnumerable(Of Row)
        Private ReadOnly _rows As RowCollection

        Friend Sub New(rows As RowCollection)
            _rows = rows
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Enumerable.Count(Me)
            End Get
        End Property

        Public Sub Clear()
            For Each r In _rows.Where(Function(x) x.Selected).ToList()
                r.Selected = False
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Dim sel = If(_rows.Owner Is Nothing, New CellRange(-1, -1), _rows.Owner.Selection)
            Return _rows.Where(Function(x, i) x.Selected OrElse (sel.TopRow >= 0 AndAlso i >= sel.TopRow AndAlso i <= sel.BottomRow)).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ColumnCollection
        Inherits RowColCollection(Of Column)
    End Class

End Namespace
