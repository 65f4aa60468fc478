' Builds two parts of the main window: a text list with one entry per index from 1 to Max, and the
' channel input grid. That grid has one editable column of labelled rows, two read-only group
' heading rows, and combo boxes placed in the section-type and discharge-method rows.
' SetupChannelInputGrid clears and rebuilds the rows in a fixed order, so the row indexes used for
' headers and cells stay in step. It then calls UpdateChInputGrid and selects the first cell.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid

Imports System.Windows.Threading
Imports Microsoft.VisualBasic

Partial Public Class MainWindow
    Inherits Window


    Sub UpdateGwList()
        Dim GwItem As String
        Dim GwListItems As New ArrayList()
        GwListItems.Clear()
        ' Index 0 is skipped. An index with an empty GwId still gets a placeholder entry, so each
        ' list position lines up with its index.
        For SharedIndex = 1 To Max
            If GwId(SharedIndex) <> "" Then
                ' Chr(13) breaks each entry into two lines. For example, index 3 with GwId "A"
                ' gives "3 - A" on the first line and the two sizes, joined by " x ", on an
                ' indented second line.
                GwItem = Format(SharedIndex, "#0") + " - " + GwId(SharedIndex) + Chr(13)
                GwItem = GwItem + "      " + Format(GwBtmWid(SharedIndex), UnitFormat) + " x " + Format(GwBtmLen(SharedIndex), UnitFormat)
                GwListItems.Add(GwItem)
            Else
                GwItem = Format(SharedIndex, "0") + " -" + Chr(13) + " "
                GwListItems.Add(GwItem)
            End If
        Next SharedIndex
        ' A new ArrayList is built on each call and replaces the previous ItemsSource.
        GwList.ItemsSource = GwListItems
    End Sub

    Sub SetupChannelInputGrid()
        ' Guards against a zero or negative channel number before it is shown in the column
        ' header.
        If ChNo <= 0 Then ChNo = 1
        With ChInputGrid.RowHeaders
            .Columns(0).Width = New GridLength(140)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        With ChInputGrid
            .Columns(0).Width = New GridLength(180)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
            .Marquee.StrokeThickness = 1
        End With
        With ChInputGrid.ColumnHeaders
            .Rows(0).Height = 25
            .Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Rows(0).FontFamily = New FontFamily("Arial Bold")
            .Item(0, 0) = Format(ChNo, "#0")
        End With
        ChInputGrid.TopLeftCells(0, 0) = "Channel Number "
        ChInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        ChInputGrid.TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial Bold")
        ' Clearing first keeps repeated calls from appending duplicate rows.
        ChInputGrid.Rows.Clear()
        ChInputGrid.Visibility = Visibility.Visible
        ChInputGrid.CellFactory = New MyCellFactory

        ' The order of these Adds fixes row indexes 0 to 12, which the headers and cell
        ' assignments below depend on. Inserting a row would shift every later index.
        ChInputGrid.Rows.Add(New Row())             ' Name

        ChInputGrid.Rows.Add(New GroupRow())        ' Channel / Pipe

        ChInputGrid.Rows.Add(New Row())             ' Section Type
        ChInputGrid.Rows.Add(New Row())             ' Bottom Width
        ChInputGrid.Rows.Add(New Row())             ' Left slope %
        ChInputGrid.Rows.Add(New Row())             ' Right slope %
        ChInputGrid.Rows.Add(New Row())             ' Depth
        ChInputGrid.Rows.Add(New Row())             ' Invert elev
        ChInputGrid.Rows.Add(New Row())             ' slope %
        ChInputGrid.Rows.Add(New Row())             ' roughness %

        ChInputGrid.Rows.Add(New GroupRow())        ' Discharge
        ChInputGrid.Rows.Add(New Row())             ' Discharge Method
        ChInputGrid.Rows.Add(New Row())             ' No. v or q inc.

        With ChInputGrid
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
            .Columns(0).IsReadOnly = False

            .RowHeaders(0, 0) = "Name "
            .RowHeaders(2, 0) = "Section Type "
            .RowHeaders(3, 0) = "Bottom Width (" + UnitFeet + ") "
            .RowHeaders(4, 0) = "Side Slope Left, z:1 "
            .RowHeaders(5, 0) = "Side Slope Right, z:1 "
            .RowHeaders(6, 0) = "Total Depth (" + UnitFeet + ") "
            .RowHeaders(7, 0) = "Invert Elevation (" + UnitFeet + ") "
            .RowHeaders(8, 0) = "Slope (%) "
            .RowHeaders(9, 0) = "Manning's n-value "
            .RowHeaders(11, 0) = "Discharge Method "
            .RowHeaders(12, 0) = "No. Increments "
        End With

        ' Group rows 1 and 10 carry heading text only, and are made read-only.
        ChInputGrid(1, 0) = "Channel / Pipe"
        ChInputGrid.Rows(1).IsReadOnly = True
        ChInputGrid(10, 0) = "Discharge"
        ChInputGrid.Rows(10).IsReadOnly = True


        ChShape = New ComboBox
        ChShape.Margin = New Thickness(-2, 1.5, -2, 1.5)
        ChShape.Padding = New Thickness(5, 2, 0, 0)
        ChShape.IsTabStop = False
        ChShape.Background = ChInputGrid.Background
        ' Item 0 is a prompt rather than a shape. SelectedIndex 0 below leaves no real shape
        ' chosen at first.
        ChShape.Items.Add("Show choices...")
        ChShape.Items.Add("Rectangular")
        ChShape.Items.Add("Trapezoidal")
        ChShape.Items.Add("Triangular")
        ChShape.Items.Add("User-defined")
        ChShape.Items.Add("Parabolic")
        ChShape.Items.Add("Circular Pipe")
        ChShape.Items.Add("Rectangular Pipe")
        ChShape.Items.Add("Elliptical Pipe")
        ChShape.Items.Add("Arch Pipe")
        ChShape.SelectedIndex = 0
        ChInputGrid(2, 0) = ChShape
        ' The row is read-only, so the choice is made through the embedded combo box and not typed
        ' into the cell.
        ChInputGrid.Rows(2).IsReadOnly = True

        ChMethodcmb = New ComboBox
        ChMethodcmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        ChMethodcmb.Padding = New Thickness(5, 2, 0, 0)
        ChMethodcmb.IsTabStop = False
        ChMethodcmb.Background = ChInputGrid.Background
        ChMethodcmb.Items.Add("Q vs Depth")
        ChMethodcmb.Items.Add("Known Q")
        ChMethodcmb.Items.Add("Known Depth")
        ChMethodcmb.Items.Add("User-defined")

        ' The method starts on "Q vs Depth".
        ChMethodcmb.SelectedIndex = 0
        ChInputGrid(11, 0) = ChMethodcmb
        ChInputGrid.Rows(11).IsReadOnly = True

        ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).MinWidth = 1
        ' A star width makes the last column stretch to fill the grid's remaining width.
        ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        ' Called only after every row and combo box exists.
        UpdateChInputGrid()
        ChInputGrid.Select(0, 0, False)
    End Sub
End Class
