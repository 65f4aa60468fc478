' Edits the shared default inlet properties (curb, grate, gutter and structure) in a two-column
' FlexGrid, reading from and writing back to module-level variables such as DInletLength and
' DStrType. On load the grid is emptied and rebuilt with two columns and fourteen rows, then
' SetupInputGrid fills in the labels, the current defaults and two combo boxes. OK parses the
' edited cells into the shared values, clamps some of them, redraws the grid and marks results as
' stale. Reset overwrites the shared values with fixed metric or customary sets chosen by GoMetric
' and does the same. Close leaves the shared values unchanged.
Imports System.Windows
Imports System.Windows.Controls

Public Class InletDefaults
    ''' <summary>
    ''' cmbA and cmbB are replaced with new instances on every SetupInputGrid call, and OkBut_Click
    ''' reads the instances currently placed in the grid.
    ''' </summary>
    Private cmbA As New ComboBox
    Private cmbB As New ComboBox
    Private cmbC As New ComboBox

    Private Sub InletDefaults_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Unbinding and clearing every row and column lets cells be assigned by index; the 2
        ' columns and 14 rows created here must match the indices 0–13 and 0–1 used in
        ' SetupInputGrid.
        InletGrid.ItemsSource = Nothing
        InletGrid.RowHeaders.Rows.Clear()
        InletGrid.ColumnHeaders.Columns.Clear()
        InletGrid.Rows.Clear()
        InletGrid.Columns.Clear()
        '
        'create 2 columns and 14 rows
        For CursorX = 1 To 2
            InletGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next CursorX
        For CursorX = 1 To 14
            InletGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next CursorX
        '
        SetupInputGrid()
    End Sub

    ''' <summary>
    ''' Runs after load, OK and Reset and rewrites every label and value cell from the shared
    ''' variables, so after OK the grid shows the parsed and clamped values, e.g. a gutter n typed
    ''' as -1 reappears as 0.013.
    ''' </summary>
    Sub SetupInputGrid()
        '
        With InletGrid.RowHeaders
            .Columns(0).Width = New GridLength(65)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).AllowMerging = True
        End With


        ' With merging on, adjacent row headers with identical text, such as the three "Curb"
        ' rows, merge into one group label, so each group's rows must stay contiguous.
        InletGrid.AllowMerging = C1.WPF.FlexGrid.AllowMerging.All
        '
        InletGrid.RowHeaders(0, 0) = "Curb"
        InletGrid.RowHeaders(1, 0) = "Curb"
        InletGrid.RowHeaders(2, 0) = "Curb"
        InletGrid.RowHeaders(3, 0) = "Grate"
        InletGrid.RowHeaders(4, 0) = "Grate"
        InletGrid.RowHeaders(5, 0) = "Grate"
        InletGrid.RowHeaders(6, 0) = "Gutter"
        InletGrid.RowHeaders(7, 0) = "Gutter"
        InletGrid.RowHeaders(8, 0) = "Gutter"
        InletGrid.RowHeaders(9, 0) = "Gutter"
        InletGrid.RowHeaders(10, 0) = "Gutter"
        InletGrid.RowHeaders(11, 0) = "Structure"
        InletGrid.RowHeaders(12, 0) = "Structure"
        InletGrid.RowHeaders(13, 0) = "Structure"
        '
        With InletGrid
            .ColumnHeaders.Rows(0).Height = "37"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).Width = New GridLength(190)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            .Columns(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Description"
            .ColumnHeaders(0, 1) = "Default"
        End With
        'column 1
        InletGrid(0, 0) = "Inlet Length (" & UnitFeet & ") "
        InletGrid(1, 0) = "Throat Height (" & UnitIn & ") "
        InletGrid(2, 0) = "Opening Type (Global Fixed) "
        InletGrid(3, 0) = "Clear Opening Area (" & UnitArea & ") "
        InletGrid(4, 0) = "Width (" & UnitFeet & ") "
        InletGrid(5, 0) = "Length (" & UnitFeet & ") "
        InletGrid(6, 0) = "Cross Slope, Sx (" & UnitFeet & "/" & UnitFeet & ") "
        InletGrid(7, 0) = "Gutter Cross Slope, Sw (" & UnitFeet & "/" & UnitFeet & ") "
        InletGrid(8, 0) = "Width (" & UnitFeet & ") "
        InletGrid(9, 0) = "Local Depression (" & UnitIn & ") "
        InletGrid(10, 0) = "n-value "
        InletGrid(11, 0) = "Shape "
        InletGrid(12, 0) = "Length (" & UnitFeet & ") "
        InletGrid(13, 0) = "Width (" & UnitFeet & ") "


        'defaults column 2
        InletGrid.Marquee.StrokeThickness = 1
        InletGrid.Columns(0).IsReadOnly = True
        InletGrid.Columns(1).IsReadOnly = False
        InletGrid.CellFactory = New MyCellFactory

        cmbA = New System.Windows.Controls.ComboBox
        cmbA.Margin = New Thickness(-4, 1, -4, 1)
        cmbA.Items.Add("Horiz")
        cmbA.Items.Add("Inclined")
        ' The combo box itself is stored as the cell value, so OK reads its SelectedItem rather
        ' than any cell text.
        InletGrid(2, 1) = cmbA
        ' Any stored value other than "Inclined" selects Horiz, and any DStrType other than "Rect"
        ' selects Cir, so both combos always have a selection when OK reads them.
        Select Case DCurbOpening
            Case "Inclined" : cmbA.SelectedIndex = 1
            Case Else : cmbA.SelectedIndex = 0
        End Select

        cmbB = New System.Windows.Controls.ComboBox
        cmbB.Margin = New Thickness(-4, 1, -4, 1)
        cmbB.Items.Add("Cir")
        cmbB.Items.Add("Rect")
        InletGrid(11, 1) = cmbB
        Select Case DStrType
            Case "Rect" : cmbB.SelectedIndex = 1
            Case Else : cmbB.SelectedIndex = 0
        End Select

        InletGrid(0, 1) = Format(DInletLength, UnitFormat)
        ' Throat height and depression are shown as whole numbers; because OK parses the cell
        ' text, a fractional value is rounded away after one OK.
        InletGrid(1, 1) = Format(DThroatHt, "##0")
        InletGrid(3, 1) = Format(DGrateArea, UnitFormat)
        InletGrid(4, 1) = Format(DGrateWidth, UnitFormat)
        InletGrid(5, 1) = Format(DGrateLength, UnitFormat)
        InletGrid(6, 1) = Format(DefaultSx, UnitFormat)
        InletGrid(7, 1) = Format(DefaultSw, UnitFormat)
        InletGrid(8, 1) = Format(DGutterWidth, UnitFormat)
        InletGrid(9, 1) = Format(DDepressed, "##0")
        InletGrid(10, 1) = Format(DGutterNv, "0.000")
        InletGrid(12, 1) = Format(DStrLen, UnitFormat)
        InletGrid(13, 1) = Format(DStrWid, UnitFormat)

        '
        InletGrid.Select(0, 1, True)
        ' The Default column takes all remaining width through a star size, but never less than
        ' 20.
        InletGrid.Columns(InletGrid.Columns.Count - 1).MinWidth = 20
        InletGrid.Columns(InletGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)


    End Sub

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.WindowState = WindowState.Normal
        Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
    End Sub

    Private Sub CloseBut_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CloseBut.Click
        Me.Close()
    End Sub


    Private Sub OkBut_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles OkBut.Click

        ' Val reads the leading numeric part of the text and gives 0 for text with no number, so
        ' "4.5 ft" becomes 4.5 and an empty cell becomes 0.
        DInletLength = CSng(Val(InletGrid(0, 1)))
        DThroatHt = CSng(Val(InletGrid(1, 1)))
        ' A negative throat height is clamped to 0; the depression below is clamped the same way.
        Select Case DThroatHt
            Case Is < 0 : DThroatHt = 0
        End Select

        DCurbOpening = cmbA.SelectedItem.ToString
        DGrateArea = CSng(Val(InletGrid(3, 1)))
        DGrateWidth = CSng(Val(InletGrid(4, 1)))
        DGrateLength = CSng(Val(InletGrid(5, 1)))
        DefaultSx = CSng(Val(InletGrid(6, 1)))
        DefaultSw = CSng(Val(InletGrid(7, 1)))
        DGutterWidth = CSng(Val(InletGrid(8, 1)))
        ' A zero or negative gutter width, such as one from an empty cell, is replaced by 2 times
        ' SiFeetFactor.
        Select Case DGutterWidth
            Case Is <= 0 : DGutterWidth = 2 * SiFeetFactor
        End Select
        DDepressed = CSng(Val(InletGrid(9, 1)))
        Select Case DDepressed
            Case Is < 0 : DDepressed = 0
        End Select
        DGutterNv = CSng(Val(InletGrid(10, 1)))
        ' A gutter n-value of zero or less falls back to 0.013.
        Select Case DGutterNv
            Case Is <= 0 : DGutterNv = 0.013
        End Select
        DStrType = cmbB.SelectedItem.ToString
        DStrLen = CSng(Val(InletGrid(12, 1)))
        DStrWid = CSng(Val(InletGrid(13, 1)))
        ' A circular structure has only one dimension, so the width is forced to equal the length;
        ' Cir with length 1.22 and width 3 is stored as 1.22 by 1.22.
        Select Case DStrType
            Case "Cir" : DStrWid = DStrLen
        End Select
        '
        SetupInputGrid()
        ' Clears the shared flag so results computed with the old defaults are treated as out of
        ' date.
        ResultsAreCurrent = False
    End Sub

    Private Sub ResetBut_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ResetBut.Click

        ' Both branches assign every default variable, so switching unit systems leaves no value
        ' from the other set behind.
        Select Case GoMetric
            Case True
                'metric defaults
                DInletLength = 1.22
                DThroatHt = 100
                DCurbOpening = "Horiz"
                DGrateArea = 0.4
                DGrateWidth = 0.635
                DGrateLength = 0.635
                DefaultSx = 0.02
                DefaultSw = 0.05
                DGutterWidth = 0.635
                DDepressed = 50
                DGutterNv = 0.013
                DStrType = "Cir"
                DStrLen = 1.22
                DStrWid = 1.22
            Case Else
                'us customary defaults
                DInletLength = 4
                DThroatHt = 4
                DCurbOpening = "Horiz"
                DGrateArea = 2
                DGrateWidth = 2
                DGrateLength = 2
                DefaultSx = 0.02
                DefaultSw = 0.05
                DGutterWidth = 2
                DDepressed = 2
                DGutterNv = 0.013
                DStrType = "Cir"
                DStrLen = 4
                DStrWid = 4

        End Select
        '
        SetupInputGrid()
        ' As with OK, the grid is redrawn and earlier results are flagged as not current.
        ResultsAreCurrent = False
    End Sub


End Class
