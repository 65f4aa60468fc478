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
    Private FinishMe As Boolean = False

    ''' <summary>
    ''' Ribbon index 0 shows the IDF wizard, 1 the precipitation manager and 2 the storm builder.
    ''' Each refreshes its table before setting the title.
    ''' </summary>
    Private Sub RibbonRain_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles RibbonRain.MouseUp
        Select Case RibbonRain.SelectedIndex
            Case 0
                PlotIDF()
                SetupIDFTable()
                MainTab.SelectedIndex = 0
                Me.Title = "Rainfall IDF Wizard - " & IdfFilename
            Case 1
                MainTab.SelectedIndex = 6
                SetUpPrecipTable()
                Me.Title = "Precipitation Manager - " & PrecipFilename
            Case 2
                MainTab.SelectedIndex = 7
                ' A stored index outside 1 to NoStorms is replaced by the first active storm, or 1
                ' when none is active. WaitAMinute stays True through these selections and is
                ' cleared before the table and plot are rebuilt.
                If StormIndex <= 0 Or StormIndex > NoStorms Then
                    StormIndex = 1
                    WaitAMinute = True
                    Index01.IsSelected = True
                    For X = 1 To NoStorms
                        If ActiveStorm(X) = True Then
                            ' Builds the names Index01 to Index20 used by the tree items. For any
                            ' X outside that range FindName returns Nothing and setting IsSelected
                            ' throws, so NoStorms must not exceed 20.
                            Dim TempStr As String = "Index" & Format(X, "00")
                            Dim TVI As TreeViewItem = Me.FindName(TempStr)
                            TVI.IsSelected = True
                            StormIndex = X
                            Exit For
                        End If
                    Next
                Else
                    Dim TempStr As String = "Index" & Format(StormIndex, "00")
                    Dim TVI As TreeViewItem = Me.FindName(TempStr)
                    TVI.IsSelected = True
                End If
                WaitAMinute = False
                SetupStormTable()
                PlotStorm()
                ' With no custom storm file the title carries no file name.
                If CustomStormFilename = "" Then
                    Me.Title = "Storm Builder"
                Else
                    Me.Title = "Storm Builder - " & CustomStormFilename
                End If

        End Select
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        Dim TestHeight As Double = System.Windows.SystemParameters.WorkArea.Height
        Dim TestWidth As Double = System.Windows.SystemParameters.WorkArea.Width
        Try
            Dim r As Rect = My.Settings.IDFWindowPosition

            ' An unset setting gives a zero-size rect, so the window is centred instead. One
            ' nonzero dimension is enough to restore.
            If (r.Width > 0) Or (r.Height > 0) Then
                Me.Top = r.Top
                Me.Left = r.Left
                ' Width and height are restored only when the window does not size to its content.
                If Me.SizeToContent = SizeToContent.Manual Then
                    Me.Width = r.Width
                    Me.Height = r.Height
                End If
            Else
                Me.Width = 1025
                Me.Height = 625
                ' Centred horizontally and a little above centre vertically. A 1920 by 1040 work
                ' area gives Left = (1920 - 1025) * 0.5 = 447.5 and Top = (1040 - 625) * 0.4 =
                ' 166.
                Me.Left = (TestWidth - Me.Width) * 0.5
                Me.Top = (TestHeight - Me.Height) * 0.4
                ' A work area smaller than 1025 by 625 gives negative offsets, so the window is
                ' pinned 5 from the edge.
                If Me.Top < 0 Then Me.Top = 5
                If Me.Left < 0 Then Me.Left = 5
            End If
        Catch ex As Exception
            Me.Width = 1025
            Me.Height = 625
            Me.Left = (TestWidth - Me.Width) * 0.5
            Me.Top = (TestHeight - Me.Height) * 0.4
            If Me.Top < 0 Then Me.Top = 5
            If Me.Left < 0 Then Me.Left = 5
        End Try
    End Sub

    ''' <summary>
    ''' Files are checked in the order IDF, precipitation, custom storm. Cancel at any prompt keeps
    ''' the window open and skips the later prompts and the position save, but files already saved
    ''' stay saved.
    ''' </summary>
    Private Sub WindowIDF_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If INeedSaved.IDFFile = True Then
            ' With auto-save on, the file is written without asking.
            If AutoSaveIDF = False Then
                Select Case MessageBox.Show("Save changes to IDF File?", "VeldaTix", MessageBoxButton.YesNoCancel)
                    Case MessageBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                    Case MessageBoxResult.No

                    Case MessageBoxResult.Yes
                        ' If the save dialog is closed without a choice, nothing is saved and
                        ' closing goes on.
                        SaveIDFDialog()
                End Select
            Else
                SaveIDFCurves()
            End If
        Else

        End If
        If INeedSaved.PrecipFile = True Then
            If AutoSavePrecip = False Then
                Select Case MessageBox.Show("Save changes to Precipitation File?", "VeldaTix", MessageBoxButton.YesNoCancel)
                    Case MessageBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                    Case MessageBoxResult.No

                    Case MessageBoxResult.Yes
                        SavePrecipDialog()
                End Select
            Else
                SavePrecipFile()
            End If
        Else

        End If
        If INeedSaved.CustomStormFile = True Then
            If AutoSaveCustomStorm = False Then
                Select Case MessageBox.Show("Save changes to Custom Design Storm File?", "VeldaTix", MessageBoxButton.YesNoCancel)
                    Case MessageBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                    Case MessageBoxResult.No

                    Case MessageBoxResult.Yes
                        SaveCustomDialog()
                End Select
            Else
                SaveCustomStorm()
            End If
        Else

        End If
        ' RestoreBounds holds the normal size and position even when the window closes maximized.
        My.Settings.IDFWindowPosition = Me.RestoreBounds
        My.Settings.Save()
    End Sub

    Public Sub SaveIDFDialog()
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.DefaultExt = ".idf" ' Default file extension
        dlg.Filter = "Rainfall file (.idf)|*.idf" ' Filter files by extension
        dlg.FileName = IdfFilename
        ' Show save file dialog box
        Dim result? As Boolean = dlg.ShowDialog()

        ' Process save file dialog box results
        If result = True Then
            Dim filename As String = dlg.FileName
            ' The name alone is used in the title, so "C:\Rain\site.idf" gives "site.idf". The
            ' full path is set before saving.
            IdfFilename = System.IO.Path.GetFileName(dlg.FileName)
            IDFFilePath = dlg.FileName
            SaveIDFCurves()
        End If
    End Sub

    Public Sub SavePrecipDialog()
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.DefaultExt = ".pcp" ' Default file extension
        dlg.Filter = "Precipitation file (.pcp)|*.pcp" ' Filter files by extension
        dlg.FileName = PrecipFilename
        ' Show save file dialog box
        Dim result? As Boolean = dlg.ShowDialog()

        ' Process save file dialog box results
        If result = True Then
            Dim filename As String = dlg.FileName
            PrecipFilename = System.IO.Path.GetFileName(dlg.FileName)
            PrecipFilePath = dlg.FileName
            SavePrecipFile()
        End If
    End Sub

    Public Sub SaveCustomDialog()
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.DefaultExt = ".cds" ' Default file extension
        dlg.Filter = "Custom Design Storm file (.cds)|*.cds" ' Filter files by extension
        dlg.FileName = CustomStormFilename
        ' Show save file dialog box
        Dim result? As Boolean = dlg.ShowDialog()

        ' Process save file dialog box results
        If result = True Then
            Dim filename As String = dlg.FileName
            CustomStormFilename = System.IO.Path.GetFileName(dlg.FileName)
            CustomStormFilePath = dlg.FileName
            SaveCustomStorm()
        End If
    End Sub

#End Region

    Private StormChartStyle As Integer = 0


    Private Sub WindowIDF_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Collapses the first row of the ribbon's template grid. The ribbon template must have a
        ' Grid as its first visual child, or this conversion fails.
        Dim xxx As Grid = VisualTreeHelper.GetChild(Me.RibbonRain, 0)
        If Not xxx Is DBNull.Value Then
            xxx.RowDefinitions(0).Height = New GridLength(0)
        End If


        ' If no storm is active, StormIndex keeps its earlier value and the range check below
        ' decides.
        For X = 1 To NoStorms
            If ActiveStorm(X) = True Then
                StormIndex = X
                Exit For
            End If
        Next
        ' Only an out-of-range index falls back here, and storm 1 is then marked active.
        If StormIndex < 1 Or StormIndex > NoStorms Then
            StormIndex = 1
            ActiveStorm(StormIndex) = True
        End If
        FIndex = 0
        FinishMe = False

        'either first time thru/reset or need to add/subtract columns
        'need to here drop all and then add only needed rows and columns
        IDFTable.ItemsSource = Nothing
        ' Headers are cleared too, so each table is rebuilt from no rows or columns, whatever Idf
        ' was before.
        IDFTable.RowHeaders.Rows.Clear()
        IDFTable.ColumnHeaders.Columns.Clear()
        IDFTable.Rows.Clear()
        IDFTable.Columns.Clear()

        ' One column per Idf and 25 rows.
        For X = 1 To Idf
            IDFTable.Columns.Add(New Column)
        Next
        For X = 1 To 25
            IDFTable.Rows.Add(New Row)
        Next
        SetupIDFTable()
        'need to here drop all and then add only needed rows and columns
        Hydro35Table.ItemsSource = Nothing
        Hydro35Table.RowHeaders.Rows.Clear()
        Hydro35Table.ColumnHeaders.Columns.Clear()
        Hydro35Table.Rows.Clear()
        Hydro35Table.Columns.Clear()
        For X = 1 To 3
            Hydro35Table.Columns.Add(New Column)
        Next
        For X = 1 To 2
            Hydro35Table.Rows.Add(New Row)
        Next
        SetupHydro35Table()
        'need to here drop all and then add only needed rows and columns
        NOAATable.ItemsSource = Nothing
        NOAATable.RowHeaders.Rows.Clear()
        NOAATable.ColumnHeaders.Columns.Clear()
        NOAATable.Rows.Clear()
        NOAATable.Columns.Clear()
        For X = 1 To 2
            NOAATable.Columns.Add(New Column)
        Next
        For X = 1 To 4
            NOAATable.Rows.Add(New Row)
        Next
        SetupNOAATable()
        'need to here drop all and then add only needed rows and columns
        ExistingIDFTable.ItemsSource = Nothing
        ExistingIDFTable.RowHeaders.Rows.Clear()
        ExistingIDFTable.ColumnHeaders.Columns.Clear()
        ExistingIDFTable.Rows.Clear()
        ExistingIDFTable.Columns.Clear()
        For X = 1 To Idf
            ExistingIDFTable.Columns.Add(New Column)
        Next
        For X = 1 To 4
            ExistingIDFTable.Rows.Add(New Row)
        Next
        SetupExistingTable()
        'need to here drop all and then add only needed rows and columns
        CoeffTable.ItemsSource = Nothing
        CoeffTable.RowHeaders.Rows.Clear()
        CoeffTable.ColumnHeaders.Columns.Clear()
        CoeffTable.Rows.Clear()
        CoeffTable.Columns.Clear()
        For X = 1 To Idf
            CoeffTable.Columns.Add(New Column)
        Next
        For X = 1 To 5
            CoeffTable.Rows.Add(New Row)
        Next
        SetupCoeffTable()
        'need to here drop all and then add only needed rows and columns
        PrecipTable.ItemsSource = Nothing
        PrecipTable.RowHeaders.Rows.Clear()
        PrecipTable.ColumnHeaders.Columns.Clear()
        PrecipTable.Rows.Clear()
        PrecipTable.Columns.Clear()
        'ok lets add two more columns
        For X = 1 To Idf + 2
            PrecipTable.Columns.Add(New Column)
        Next
        '** THIS HAS TO BE STRICTLY IN THE ORDER BELOW OR THE GROUPS WON'T COLLAPSE CORRECTLY**
        PrecipTable.Rows.Add(New Row)
        PrecipTable.Rows.Add(New GroupRow()) 'G
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())

        PrecipTable.Rows.Add(New GroupRow()) 'G
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())

        PrecipTable.Rows.Add(New GroupRow()) 'G
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())

        PrecipTable.Rows.Add(New GroupRow()) 'G
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())

        PrecipTable.Rows.Add(New GroupRow()) 'G
        PrecipTable.Rows.Add(New Row())
        PrecipTable.Rows.Add(New Row())

        PrecipTable.Rows.Add(New GroupRow()) 'G
        ' Runs no times when NoStorms is 20 or less.
        For X = 21 To NoStorms
            PrecipTable.Rows.Add(New Row())
        Next

        SetUpPrecipTable()

        ' Every group starts collapsed once the table is filled.
        For Each grp As GroupRow In PrecipTable.Rows.OfType(Of GroupRow)()
            ' Collapse the group.
            grp.IsCollapsed = True
        Next

        PlotIDF()
        Me.Title = "Rainfall IDF Wizard - " & IdfFilename
        Me.ChartTitle.Text = IDFChartTitle
        SetupStormTable()
        SetupYearRadButs()
    End Sub

#Region "Controls"
    Private WithEvents StateRegionBox As New ComboBox, textbox As New TextBox
#End Region
End Class
