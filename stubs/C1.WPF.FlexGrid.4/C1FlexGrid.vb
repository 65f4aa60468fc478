' Stand-in for the outside grid control C1FlexGrid of C1.WPF.FlexGrid.4 (not served).
' It keeps rows, columns and cell values, the selection, editing, clipboard and file
' export for real, and shows its cells in a plain WPF Grid that is rebuilt on change.
Imports System.IO
Imports System.Net
Imports System.Text

Namespace C1.WPF.FlexGrid

    Public Class C1FlexGrid
        Inherits Control

        Private ReadOnly _scroll As New ScrollViewer With {.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto,
            .VerticalScrollBarVisibility = ScrollBarVisibility.Auto, .Focusable = False}
        Private ReadOnly _table As New Grid
        Private ReadOnly _frame As New Border
        Private _pending As Boolean
        Private _selection As New CellRange(-1, -1)
        Private _factory As CellFactory
        Private _editor As TextBox
        Private _editRange As CellRange

        Public Event BeginningEdit As EventHandler(Of CellEditEventArgs)
        Public Event CellEditEnded As EventHandler(Of CellEditEventArgs)
        Public Event SelectionChanging As EventHandler(Of CellRangeEventArgs)
        Public Event SelectionChanged As EventHandler(Of CellRangeEventArgs)
        Public Event Click As MouseButtonEventHandler
        Public Event DoubleClick As MouseButtonEventHandler

        Public Sub New()
            Rows = New RowCollection With {.Owner = Me}
            Columns = New ColumnCollection
            Dim headerRows As New RowCollection From {New Row}
            Dim headerColumns As New ColumnCollection From {New Column With {.MinWidth = 20}}
            Cells = New GridPanel(Me, CellType.Cell, Rows, Columns)
            ColumnHeaders = New GridPanel(Me, CellType.ColumnHeader, headerRows, Columns)
            RowHeaders = New GridPanel(Me, CellType.RowHeader, Rows, headerColumns)
            TopLeftCells = New GridPanel(Me, CellType.TopLeft, headerRows, headerColumns)
            Watch(Rows) : Watch(Columns) : Watch(headerRows) : Watch(headerColumns)
            Focusable = True
            _scroll.Content = _table
            _frame.Child = _scroll
            For Each dp In {BackgroundProperty, BorderBrushProperty, BorderThicknessProperty}
                _frame.SetBinding(dp, New Binding(dp.Name) With {.Source = Me})
            Next
            AddVisualChild(_frame)
        End Sub

        Default Public Property Item(row As Integer, column As Integer) As Object
            Get
                Return Cells(row, column)
            End Get
            Set(value As Object)
                Cells(row, column) = value
            End Set
        End Property

        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Columns As ColumnCollection
        Public ReadOnly Property Cells As GridPanel
        Public ReadOnly Property ColumnHeaders As GridPanel
        Public ReadOnly Property RowHeaders As GridPanel
        Public ReadOnly Property TopLeftCells As GridPanel

        ''' <summary>
        ''' ItemsSource is only held, so this stub makes no rows or columns from it and
        ''' AutoGenerateColumns has no effect, whereas the library's C1FlexGrid binds rows to the
        ''' source items and generates columns from their properties.
        ''' </summary>
        Public Property ItemsSource As IEnumerable
        Public Property IsReadOnly As Boolean
        Public Property AllowEditing As Boolean = True
        ''' <summary>
        ''' ShowSort and ShowErrors are only held, so no sort glyph or error mark is drawn here,
        ''' whereas the library's grid shows them.
        ''' </summary>
        Public Property ShowSort As Boolean
        Public Property ShowErrors As Boolean
        Public Property HorizontalGridLinesBrush As Brush
        Public Property VerticalGridLinesBrush As Brush
        Public Property AllowMerging As AllowMerging
        ''' <summary>
        ''' Dragging, resizing and sorting are stored but never acted on here: header clicks don't
        ''' sort and column edges can't be dragged, as they can in the library's grid when these are
        ''' set.
        ''' </summary>
        Public Property AllowDragging As AllowDragging
        Public Property AllowResizing As AllowResizing
        Public Property AllowSorting As Boolean
        Public Property AutoGenerateColumns As Boolean = True
        ''' <summary>
        ''' SelectionMode only decides here whether Shift extends a range (CellRange) and whether a
        ''' click keeps Rows.Selected (ListBox), so every other mode selects a cell or range the
        ''' same way, whereas the library's row modes select whole rows.
        ''' </summary>
        Public Property SelectionMode As SelectionMode = SelectionMode.CellRange
        Public Property GridLinesVisibility As GridLinesVisibility = GridLinesVisibility.All
        Public Property HeadersVisibility As HeadersVisibility = HeadersVisibility.All
        Public Property ColumnHeaderBackground As Brush = Brushes.Gainsboro
        Public Property RowBackground As Brush
        Public Property AlternatingRowBackground As Brush
        Public Property CursorBackground As Brush
        Public Property SelectionBackground As Brush
        Public Property RowHeight As Double = Double.NaN
        Public Property ColumnHeaderHeight As Double = Double.NaN
        Public Property RowHeaderWidth As Double = Double.NaN
        Public Property ShowMarquee As Boolean

        ''' <summary>The context menu of the column header cells.</summary>
        Public Property ColumnHeaderContextMenu As ContextMenu
        Public ReadOnly Property Marquee As New Shapes.Rectangle With {.Stroke = Brushes.Black, .StrokeThickness = 2, .IsHitTestVisible = False}

        Public Property FrozenRows As Integer
            Get
                Return Rows.Frozen
            End Get
            Set(value As Integer)
                Rows.Frozen = value
            End Set
        End Property

        Public Property FrozenColumns As Integer
            Get
                Return Columns.Frozen
            End Get
            Set(value As Integer)
                Columns.Frozen = value
            End Set
        End Property

        Public Property HorizontalScrollBarVisibility As ScrollBarVisibility
            Get
                Return _scroll.HorizontalScrollBarVisibility
            End Get
            Set(value As ScrollBarVisibility)
                _scroll.HorizontalScrollBarVisibility = value
            End Set
        End Property

        Public Property VerticalScrollBarVisibility As ScrollBarVisibility
            Get
                Return _scroll.VerticalScrollBarVisibility
            End Get
            Set(value As ScrollBarVisibility)
                _scroll.VerticalScrollBarVisibility = value
            End Set
        End Property

        ''' <summary>Which scroll bars show: always (Both, Horizontal, Vertical), when needed (Automatic), or none.</summary>
        Public Property ScrollBars As ScrollBars
            Get
                Return _scrollBars
            End Get
            Set(value As ScrollBars)
                _scrollBars = value
                Dim show = Function(always As Boolean) If(value = ScrollBars.Automatic, ScrollBarVisibility.Auto, If(always, ScrollBarVisibility.Visible, ScrollBarVisibility.Disabled))
                _scroll.HorizontalScrollBarVisibility = show(value = ScrollBars.Both OrElse value = ScrollBars.Horizontal)
                _scroll.VerticalScrollBarVisibility = show(value = ScrollBars.Both OrElse value = ScrollBars.Vertical)
            End Set
        End Property
        Private _scrollBars As ScrollBars = ScrollBars.Automatic

        ''' <summary>Makes the on-screen cells; Nothing gives back the plain one.</summary>
        Public Property CellFactory As CellFactory
            Get
                If _factory Is Nothing Then _factory = New CellFactory
                Return _factory
            End Get
            Set(value As CellFactory)
                _factory = value
                InvalidateView()
            End Set
        End Property

        Public ReadOnly Property Selection As CellRange
            Get
                Return _selection
            End Get
        End Property

        Public Function GetPanel(cellType As CellType) As GridPanel
            Select Case cellType
                Case CellType.ColumnHeader : Return ColumnHeaders
                Case CellType.RowHeader : Return RowHeaders
                Case CellType.TopLeft : Return TopLeftCells
                Case Else : Return Cells
            End Select
        End Function

#Region "Selection"
        Public Sub [Select](row As Integer, column As Integer, Optional scrollIntoView As Boolean = True)
            [Select](New CellRange(row, column), scrollIntoView)
        End Sub

        Public Sub [Select](row As Integer, column As Integer, row2 As Integer, column2 As Integer, Optional scrollIntoView As Boolean = True)
            [Select](New CellRange(row, column, row2, column2), scrollIntoView)
        End Sub

        Public Sub [Select](range As CellRange, scrollIntoView As Boolean)
            If range.Equals(_selection) Then Return
            Dim e As New CellRangeEventArgs(Cells, range)
            RaiseEvent SelectionChanging(Me, e)
            If e.Cancel Then Return
            _selection = range
            InvalidateView()
            If scrollIntoView Then Dispatcher.BeginInvoke(Sub() _table.Children.OfType(Of FrameworkElement)().FirstOrDefault(
                Function(b) TypeOf b.Tag Is CellTag AndAlso CType(b.Tag, CellTag).Is(CellType.Cell, range.Row, range.Column))?.BringIntoView(), Threading.DispatcherPriority.Loaded)
            RaiseEvent SelectionChanged(Me, e)
        End Sub
#End Region

#Region "Editing"
        ''' <summary>Opens a text editor on the current cell; False when the cell can't be edited.</summary>
        Public Function StartEditing(fullEdit As Boolean) As Boolean
            Dim r = _selection.Row, c = _selection.Column
            If r < 0 OrElse c < 0 OrElse r >= Rows.Count OrElse c >= Columns.Count Then Return False
            If IsReadOnly OrElse Not AllowEditing OrElse Rows(r).IsReadOnly OrElse Columns(c).IsReadOnly OrElse TypeOf Me(r, c) Is UIElement Then Return False
            Dim e As New CellEditEventArgs(Cells, New CellRange(r, c))
            RaiseEvent BeginningEdit(Me, e)
            ' A check box flips; Cancel keeps only the text editor shut (the programs cancel it for every Boolean cell).
            If TypeOf Me(r, c) Is Boolean Then
                Me(r, c) = Not CBool(Me(r, c))
                RaiseEvent CellEditEnded(Me, e)
                Return True
            End If
            If e.Cancel Then Return False
            UpdateLayout()
            Dim bdr = _table.Children.OfType(Of Border).FirstOrDefault(
                Function(b) TypeOf b.Tag Is CellTag AndAlso CType(b.Tag, CellTag).Is(CellType.Cell, r, c))
            If bdr Is Nothing Then Return False
            _editRange = e.CellRange
            ' Every editable cell gets a plain TextBox in this stub, whereas the library's grid
            ' picks an editor by the column's type, such as a check box or a combo box.
            _editor = New TextBox With {.Text = CellText(Me(r, c), Columns(c)), .BorderThickness = New Thickness(0)}
            AddHandler _editor.KeyDown, AddressOf EditorKeyDown
            AddHandler _editor.LostKeyboardFocus, Sub(s, a) If s Is _editor Then FinishEditing(True) ' an old editor losing focus late leaves the open one be
            bdr.Child = _editor
            _editor.Focus()
            If fullEdit Then _editor.SelectAll() Else _editor.CaretIndex = _editor.Text.Length
            Return True
        End Function

        Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
            Select Case e.Key
                Case Key.Enter, Key.Tab
                    FinishEditing(True)
                    MoveSelection(If(e.Key = Key.Enter, 1, 0), If(e.Key = Key.Tab, 1, 0))
                    If _editor Is Nothing Then Focus()
                    e.Handled = True
                Case Key.Escape
                    FinishEditing(False)
                    Focus()
                    e.Handled = True
            End Select
        End Sub

        Private Sub FinishEditing(commit As Boolean)
            Dim editor = _editor
            If editor Is Nothing Then Return
            _editor = Nothing
            If commit Then
                ' The typed text becomes a Double only when the old value was a number, because
                ' this stub keeps no column data type, whereas the library's grid converts the
                ' text to the column's DataType.
                Dim old = Me(_editRange.Row, _editRange.Column)
                Dim d As Double
                ' A number stays a number; anything else is kept as the text typed.
                If (IsNumeric(old) AndAlso Not TypeOf old Is String) AndAlso Double.TryParse(editor.Text, d) Then
                    Me(_editRange.Row, _editRange.Column) = d
                Else
                    Me(_editRange.Row, _editRange.Column) = editor.Text
                End If
                RaiseEvent CellEditEnded(Me, New CellEditEventArgs(Cells, _editRange))
            End If
            InvalidateView()
        End Sub
#End Region

#Region "Layout"
        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return 1
            End Get
        End Property

        Protected Overrides Function GetVisualChild(index As Integer) As Visual
            Return _frame
        End Function

        Protected Overrides Function MeasureOverride(constraint As Size) As Size
            If _pending Then Rebuild()
            _frame.Measure(constraint)
            Return _frame.DesiredSize
        End Function

        Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size
            _frame.Arrange(New Rect(arrangeBounds))
            Return arrangeBounds
        End Function

        Private Sub Watch(Of T As RowCol)(list As RowColCollection(Of T))
            AddHandler list.CollectionChanged, Sub() InvalidateView()
            AddHandler list.ItemChanged, Sub() InvalidateView()
        End Sub

        ''' <summary>Asks for the cells to be laid out again at the next layout pass.</summary>
        Friend Sub InvalidateView()
            If _pending OrElse _editor IsNot Nothing Then Return
            _pending = True
            InvalidateMeasure()
        End Sub

        Private Class CellTag
            Public CellType As CellType
            Public Range As CellRange

            Public Function [Is](t As CellType, r As Integer, c As Integer) As Boolean
                Return t = CellType AndAlso Range.Row = r AndAlso Range.Column = c
            End Function
        End Class

        ''' <summary>Indexes of the rows on screen: visible, and not under a collapsed GroupRow.</summary>
        Private Shared Function ShownRows(rows As RowCollection) As List(Of Integer)
            Dim list As New List(Of Integer), collapsed = False
            For i = 0 To rows.Count - 1
                Dim g = TryCast(rows(i), GroupRow)
                If g IsNot Nothing Then collapsed = g.IsCollapsed
                If rows(i).Visible AndAlso (g IsNot Nothing OrElse Not collapsed) Then list.Add(i)
            Next
            Return list
        End Function

        Private Shared Function ShownColumns(columns As ColumnCollection) As List(Of Integer)
            Return Enumerable.Range(0, columns.Count).Where(Function(i) columns(i).Visible).ToList()
        End Function

        ''' <summary>
        ''' Every change clears and recreates the elements of all shown cells, whereas the library's
        ''' grid creates only the cells in view and reuses them as it scrolls.
        ''' </summary>
        Private Sub Rebuild()
            _pending = False
            If _editor IsNot Nothing Then Return
            For Each b In _table.Children.OfType(Of Border)()
                b.Child = Nothing
            Next
            _table.Children.Clear()
            _table.RowDefinitions.Clear()
            _table.ColumnDefinitions.Clear()
            Dim showColumnHeaders = HeadersVisibility = HeadersVisibility.All OrElse HeadersVisibility = HeadersVisibility.Column
            Dim showRowHeaders = HeadersVisibility = HeadersVisibility.All OrElse HeadersVisibility = HeadersVisibility.Row
            Dim headerRows = If(showColumnHeaders, ShownRows(ColumnHeaders.Rows), New List(Of Integer))
            Dim headerCols = If(showRowHeaders, ShownColumns(RowHeaders.Columns), New List(Of Integer))
            Dim rowList = ShownRows(Rows), colList = ShownColumns(Columns)
            For Each c In headerCols
                Dim col = RowHeaders.Columns(c)
                Dim w = If(Double.IsNaN(RowHeaderWidth) OrElse col.WidthLength.IsAbsolute, col.WidthLength, New GridLength(RowHeaderWidth))
                ' The 20-pixel floor is for an unsized header column; a width the code sets (0 or 1 hides it) stands.
                _table.ColumnDefinitions.Add(New ColumnDefinition With {.Width = w, .MinWidth = If(w.IsAbsolute, 0, col.MinWidth), .MaxWidth = col.MaxWidth})
            Next
            For Each c In colList
                Dim col = Columns(c)
                _table.ColumnDefinitions.Add(New ColumnDefinition With {.Width = col.WidthLength, .MinWidth = col.MinWidth, .MaxWidth = col.MaxWidth})
            Next
            For Each r In headerRows
                _table.RowDefinitions.Add(New RowDefinition With {.Height = RowHeightOf(ColumnHeaders.Rows(r), ColumnHeaderHeight)})
            Next
            For Each r In rowList
                _table.RowDefinitions.Add(New RowDefinition With {.Height = RowHeightOf(Rows(r), RowHeight)})
            Next
            Dim factory = CellFactory
            AddCells(factory, TopLeftCells, headerRows, headerCols, 0, 0)
            AddCells(factory, ColumnHeaders, headerRows, colList, 0, headerCols.Count)
            AddCells(factory, RowHeaders, rowList, headerCols, headerRows.Count, 0)
            AddCells(factory, Cells, rowList, colList, headerRows.Count, headerCols.Count)
            If ShowMarquee AndAlso _selection.IsValid Then
                Dim top = rowList.IndexOf(_selection.TopRow), left = colList.IndexOf(_selection.LeftColumn)
                If top >= 0 AndAlso left >= 0 Then
                    Dim oldParent = TryCast(VisualTreeHelper.GetParent(Marquee), Panel)
                    If oldParent IsNot Nothing Then oldParent.Children.Remove(Marquee)
                    Grid.SetRow(Marquee, top + headerRows.Count)
                    Grid.SetColumn(Marquee, left + headerCols.Count)
                    Grid.SetRowSpan(Marquee, Math.Max(1, rowList.Where(Function(i) i >= _selection.TopRow AndAlso i <= _selection.BottomRow).Count()))
                    Grid.SetColumnSpan(Marquee, Math.Max(1, colList.Where(Function(i) i >= _selection.LeftColumn AndAlso i <= _selection.RightColumn).Count()))
                    _table.Children.Add(Marquee)
                End If
            End If
        End Sub

        Private Shared Function RowHeightOf(row As Row, fallback As Double) As GridLength
            If row.Height >= 0 Then Return New GridLength(row.Height)
            Return If(Double.IsNaN(fallback), GridLength.Auto, New GridLength(fallback))
        End Function

        Private Function Merges(panel As GridPanel) As Boolean
            Select Case AllowMerging
                Case AllowMerging.All : Return True
                Case AllowMerging.Cells : Return panel.CellType = CellType.Cell
                Case AllowMerging.ColumnHeaders : Return panel.CellType = CellType.ColumnHeader
                Case AllowMerging.RowHeaders : Return panel.CellType = CellType.RowHeader
                Case AllowMerging.AllHeaders : Return panel.CellType <> CellType.Cell
                Case Else : Return False
            End Select
        End Function

        ''' <summary>Places one panel's cells; equal neighbours in a merging row or column share one cell.</summary>
        Private Sub AddCells(factory As CellFactory, panel As GridPanel, rowList As List(Of Integer), colList As List(Of Integer), rowOffset As Integer, colOffset As Integer)
            Dim merge = Merges(panel)
            Dim covered As New HashSet(Of Integer)
            For ri = 0 To rowList.Count - 1
                For ci = 0 To colList.Count - 1
                    If covered.Contains(ri * colList.Count + ci) Then Continue For
                    Dim r = rowList(ri), c = colList(ci)
                    Dim rowSpan = 1, colSpan = 1
                    Dim value = panel(r, c)
                    If merge AndAlso value IsNot Nothing AndAlso Not TypeOf value Is UIElement Then
                        If panel.Rows(r).AllowMerging Then
                            While ci + colSpan < colList.Count AndAlso Equals(panel(r, colList(ci + colSpan)), value)
                                colSpan += 1
                            End While
                        End If
                        If colSpan = 1 AndAlso panel.Columns(c).AllowMerging Then
                            While ri + rowSpan < rowList.Count AndAlso Equals(panel(rowList(ri + rowSpan), c), value)
                                rowSpan += 1
                            End While
                        End If
                        For dr = 0 To rowSpan - 1
                            For dc = 0 To colSpan - 1
                                covered.Add((ri + dr) * colList.Count + ci + dc)
                            Next
                        Next
                    End If
                    Dim range As New CellRange(r, c)
                    Dim element = factory.CreateCell(Me, panel.CellType, range)
                    If element Is Nothing Then Continue For
                    element.Tag = New CellTag With {.CellType = panel.CellType, .Range = range}
                    Grid.SetRow(element, ri + rowOffset)
                    Grid.SetColumn(element, ci + colOffset)
                    Grid.SetRowSpan(element, rowSpan)
                    Grid.SetColumnSpan(element, colSpan)
                    If panel.CellType = CellType.Cell Then
                        AddHandler element.PreviewMouseLeftButtonDown, AddressOf CellMouseDown
                    End If
                    _table.Children.Add(element)
                Next
            Next
        End Sub
#End Region

#Region "Mouse and keyboard"
        Private Sub CellMouseDown(sender As Object, e As MouseButtonEventArgs)
            Dim tag = CType(CType(sender, FrameworkElement).Tag, CellTag)
            If _editor IsNot Nothing Then
                If tag.Range.Equals(_editRange) Then Return
                FinishEditing(True)
            End If
            ' A click picks the rows anew: rows the code marked Selected give way to the ones clicked (004's results grid reads Rows.Selected on Click).
            If SelectionMode <> SelectionMode.ListBox Then Rows.Selected.Clear()
            If Keyboard.Modifiers = ModifierKeys.Shift AndAlso _selection.IsValid AndAlso SelectionMode = SelectionMode.CellRange Then
                [Select](New CellRange(_selection.Row, _selection.Column, tag.Range.Row, tag.Range.Column), False)
            Else
                [Select](tag.Range.Row, tag.Range.Column, False)
            End If
            ' A SelectionChanged handler may have opened the editor on the new cell: leave it the focus.
            If _editor IsNot Nothing Then e.Handled = True : Return
            If tag.Range.Row >= Rows.Count OrElse tag.Range.Column >= Columns.Count Then Return ' the handler rebuilt the grid
            ' A double click on a group row opens or closes it (the programs collapse groups for the user to open).
            Dim group = TryCast(Rows(tag.Range.Row), GroupRow)
            If group IsNot Nothing AndAlso e.ClickCount = 2 Then group.IsCollapsed = Not group.IsCollapsed : e.Handled = True : Return
            Dim value = Me(tag.Range.Row, tag.Range.Column)
            If TypeOf value Is UIElement Then Return
            Focus()
            If e.ClickCount = 2 OrElse TypeOf value Is Boolean Then
                StartEditing(True)
                e.Handled = True
            End If
        End Sub

        Protected Overrides Sub OnMouseLeftButtonUp(e As MouseButtonEventArgs)
            MyBase.OnMouseLeftButtonUp(e)
            RaiseEvent Click(Me, e)
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseButtonEventArgs)
            MyBase.OnMouseDoubleClick(e)
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled OrElse _editor IsNot Nothing OrElse Not _selection.IsValid Then Return
            Dim dr = 0, dc = 0
            Select Case e.Key
                Case Key.Up : dr = -1
                Case Key.Down, Key.Enter : dr = 1
                Case Key.Left : dc = -1
                Case Key.Right, Key.Tab : dc = 1
                Case Key.F2 : StartEditing(False) : e.Handled = True : Return
                Case Key.C
                    If Keyboard.Modifiers = ModifierKeys.Control Then Copy() : e.Handled = True
                    Return
                Case Key.V
                    If Keyboard.Modifiers = ModifierKeys.Control Then Paste() : e.Handled = True
                    Return
                Case Else : Return
            End Select
            MoveSelection(dr, dc)
            e.Handled = True
        End Sub

        ''' <summary>Moves the current cell by rows and columns on screen, over hidden ones and rows under a collapsed group.</summary>
        Private Sub MoveSelection(dr As Integer, dc As Integer)
            Dim rowList = ShownRows(Rows), colList = ShownColumns(Columns)
            Dim ri = rowList.IndexOf(_selection.Row) + dr, ci = colList.IndexOf(_selection.Column) + dc
            If ri >= 0 AndAlso ri < rowList.Count AndAlso ci >= 0 AndAlso ci < colList.Count Then [Select](rowList(ri), colList(ci))
        End Sub

        Protected Overrides Sub OnTextInput(e As TextCompositionEventArgs)
            MyBase.OnTextInput(e)
            If _editor IsNot Nothing OrElse String.IsNullOrEmpty(e.Text) OrElse Char.IsControl(e.Text(0)) Then Return
            If StartEditing(True) AndAlso _editor IsNot Nothing Then
                _editor.Text = e.Text
                _editor.CaretIndex = _editor.Text.Length
                e.Handled = True
            End If
        End Sub
#End Region

#Region "Clipboard and files"
        ''' <summary>The text a cell shows: an element's own text, a number in the column's format.</summary>
        Friend Shared Function CellText(value As Object, col As Column) As String
            If value Is Nothing Then Return ""
            Dim combo = TryCast(value, ComboBox)
            If combo IsNot Nothing Then Return If(combo.Text, "")
            Dim box = TryCast(value, TextBox)
            If box IsNot Nothing Then Return box.Text
            Dim cc = TryCast(value, ContentControl)
            If cc IsNot Nothing Then Return If(cc.Content Is Nothing, "", cc.Content.ToString())
            If TypeOf value Is UIElement Then Return ""
            Dim f = TryCast(value, IFormattable)
            If f IsNot Nothing AndAlso col IsNot Nothing AndAlso Not String.IsNullOrEmpty(col.Format) Then Return f.ToString(col.Format, Nothing)
            Return value.ToString()
        End Function

        ''' <summary>Copies the selected cells to the clipboard as tab-separated text.</summary>
        Public Sub Copy()
            If Not _selection.IsValid OrElse Rows.Count = 0 OrElse Columns.Count = 0 Then Return
            Dim sb As New StringBuilder
            For r = _selection.TopRow To Math.Min(_selection.BottomRow, Rows.Count - 1)
                If Not Rows(r).Visible Then Continue For
                Dim cells As New List(Of String)
                For c = _selection.LeftColumn To Math.Min(_selection.RightColumn, Columns.Count - 1)
                    If Columns(c).Visible Then cells.Add(CellText(Me(r, c), Columns(c)))
                Next
                sb.Append(String.Join(vbTab, cells)).Append(vbCrLf)
            Next
            Clipboard.SetText(sb.ToString())
        End Sub

        ''' <summary>Writes tab-separated clipboard text into the cells from the selection's top-left cell on.</summary>
        Public Sub Paste()
            ' Pasted values are stored as strings whatever the cell held before, whereas the
            ' library's grid converts them to each column's data type.
            If Not _selection.IsValid OrElse Not Clipboard.ContainsText() Then Return
            Dim lines = Clipboard.GetText().Replace(vbCrLf, vbLf).TrimEnd(ChrW(10)).Split(ChrW(10))
            Dim r = _selection.TopRow
            For Each line In lines
                If r >= Rows.Count Then Exit For
                Dim c = _selection.LeftColumn
                For Each value In line.Split(ChrW(9))
                    If c >= Columns.Count Then Exit For
                    If Not (IsReadOnly OrElse Rows(r).IsReadOnly OrElse Columns(c).IsReadOnly OrElse TypeOf Me(r, c) Is UIElement) Then
                        Me(r, c) = value
                    End If
                    c += 1
                Next
                r += 1
            Next
        End Sub

        ''' <summary>Sizes the columns from c1 to c2 to their contents.</summary>
        Public Sub AutoSizeColumns(c1 As Integer, c2 As Integer, extraSpace As Double)
            ' Instead of measuring the cells, this stub sets each width to Auto and uses
            ' extraSpace only as a minimum width, whereas the library measures the contents and
            ' adds extraSpace to the fixed width it sets.
            For c = Math.Max(0, c1) To Math.Min(c2, Columns.Count - 1)
                Columns(c).Width = GridLength.Auto
                Columns(c).MinWidth = Math.Max(Columns(c).MinWidth, extraSpace)
            Next
        End Sub

        ''' <summary>The rows of text that Save writes: header rows, then the cells, each with its row headers.</summary>
        Private Function ExportRows() As List(Of List(Of String))
            Dim showColumnHeaders = HeadersVisibility = HeadersVisibility.All OrElse HeadersVisibility = HeadersVisibility.Column
            Dim showRowHeaders = HeadersVisibility = HeadersVisibility.All OrElse HeadersVisibility = HeadersVisibility.Row
            Dim headerCols = If(showRowHeaders, ShownColumns(RowHeaders.Columns), New List(Of Integer))
            Dim colList = ShownColumns(Columns)
            Dim result As New List(Of List(Of String))
            If showColumnHeaders Then
                For Each r In ShownRows(ColumnHeaders.Rows)
                    result.Add(headerCols.Select(Function(c) CellText(TopLeftCells(r, c), Nothing)).Concat(
                               colList.Select(Function(c) CellText(ColumnHeaders(r, c), Nothing))).ToList())
                Next
            End If
            For Each r In ShownRows(Rows)
                result.Add(headerCols.Select(Function(c) CellText(RowHeaders(r, c), Nothing)).Concat(
                           colList.Select(Function(c) CellText(Me(r, c), Columns(c)))).ToList())
            Next
            Return result
        End Function

        ''' <summary>Writes the shown cells as comma-separated, tab-separated or HTML-table text.</summary>
        Public Sub Save(stream As Stream, format As FileFormat)
            Dim lines = ExportRows()
            Dim sb As New StringBuilder
            Select Case format
                Case FileFormat.Csv
                    For Each line In lines
                        sb.AppendLine(String.Join(",", line.Select(
                            Function(cell) If(cell.IndexOfAny({","c, """"c, ChrW(10), ChrW(13)}) >= 0, """" & cell.Replace("""", """""") & """", cell))))
                    Next
                Case FileFormat.Text
                    For Each line In lines
                        ' A header broken over lines (Chr(13) in the programs' titles) stays on its row.
                        sb.AppendLine(String.Join(vbTab, line.Select(Function(cell) cell.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " "))))
                    Next
                Case FileFormat.Html
                    Dim headerCount = If(HeadersVisibility = HeadersVisibility.All OrElse HeadersVisibility = HeadersVisibility.Column, ShownRows(ColumnHeaders.Rows).Count, 0)
                    sb.AppendLine("<html><body><table border=""1"" cellspacing=""0"">")
                    For i = 0 To lines.Count - 1
                        Dim tag = If(i < headerCount, "th", "td")
                        sb.Append("<tr>")
                        For Each cell In lines(i)
                            sb.Append("<" & tag & ">" & WebUtility.HtmlEncode(cell) & "</" & tag & ">")
                        Next
                        sb.AppendLine("</tr>")
                    Next
                    sb.AppendLine("</table></body></html>")
            End Select
            Dim bytes = New UTF8Encoding(False).GetBytes(sb.ToString())
            stream.Write(bytes, 0, bytes.Length)
            stream.Flush()
        End Sub
#End Region

    End Class

End Namespace
