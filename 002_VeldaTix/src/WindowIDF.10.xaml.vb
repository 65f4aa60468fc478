Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports VeldaTix.CollectionViewFlex
Partial Public Class WindowIDF
    Inherits System.Windows.Window

    Friend WithEvents Custom As System.Windows.Controls.TreeViewItem

    ''' <summary>
    ''' Return periods that are not active stay visible but disabled and dimmed to 0.65 opacity;
    ''' ActiveP(1) to ActiveP(8) map to Year001 through Year100.
    ''' </summary>
    Private Sub SetupYearRadButs()
        Year025.Content = IDFIndex6.ToString + "-Yr"
        Year050.Content = IDFIndex7.ToString + "-Yr"
        Year100.Content = IDFIndex8.ToString + "-Yr"
        Year001.IsEnabled = ActiveP(1)
        If ActiveP(1) = False Then Year001.Opacity = 0.65 Else Year001.Opacity = 1
        Year002.IsEnabled = ActiveP(2)
        If ActiveP(2) = False Then Year002.Opacity = 0.65 Else Year002.Opacity = 1
        Year003.IsEnabled = ActiveP(3)
        If ActiveP(3) = False Then Year003.Opacity = 0.65 Else Year003.Opacity = 1
        Year005.IsEnabled = ActiveP(4)
        If ActiveP(4) = False Then Year005.Opacity = 0.65 Else Year005.Opacity = 1
        Year010.IsEnabled = ActiveP(5)
        If ActiveP(5) = False Then Year010.Opacity = 0.65 Else Year010.Opacity = 1
        Year025.IsEnabled = ActiveP(6)
        If ActiveP(6) = False Then Year025.Opacity = 0.65 Else Year025.Opacity = 1
        Year050.IsEnabled = ActiveP(7)
        If ActiveP(7) = False Then Year050.Opacity = 0.65 Else Year050.Opacity = 1
        Year100.IsEnabled = ActiveP(8)
        If ActiveP(8) = False Then Year100.Opacity = 0.65 Else Year100.Opacity = 1
    End Sub

    ''' <summary>
    ''' StormIndex and FIndex are saved and put back so the selection in place before the rebuild is
    ''' kept, whatever BuildStormArrays leaves in them.
    ''' </summary>
    Public Sub RebuildStorms()
        Dim SI As Integer = StormIndex
        Dim FI As Integer = FIndex
        BuildStormArrays()
        StormIndex = SI
        FIndex = FI
        SetupStormTable()
        PlotStorm()
    End Sub

    Private Sub btnCum_Click(sender As Object, e As RoutedEventArgs) Handles btnCum.Click
        YearAll.Visibility = Windows.Visibility.Visible
        PlotStorm()
        SetupStormTable()
    End Sub

    ''' <summary>
    ''' The All option applies only to cumulative view, so it is unchecked in favour of Year000
    ''' before being hidden.
    ''' </summary>
    Private Sub btnInc_Click(sender As Object, e As RoutedEventArgs) Handles btnInc.Click
        If YearAll.IsChecked Then Year000.IsChecked = True
        YearAll.Visibility = Windows.Visibility.Hidden
        PlotStorm()
        SetupStormTable()
    End Sub

    ''' <summary>
    ''' The selected storm is cleared across all Idf frequency columns, but only column 0 is
    ''' refilled from the table.
    ''' </summary>
    Private Sub btnStormApply_Click(sender As Object, e As RoutedEventArgs) Handles btnStormApply.Click
        'Clear out storm arrays
        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next X
        Next Y
        StmDur(StormIndex) = 0
        StmTI(StormIndex) = 0
        'Fill out storm arrays
        For X = 1 To StormTable.Rows.Count - 1
            ' Rows holding zero or blank are skipped, so their Pt and Pr stay 0.
            If Val(StormTable(X, 1)) > 0 Then
                ' Duration in hours comes from the last table row with a positive value, e.g. Dur
                ' = 5 and last row 24 give 24 * 5 / 60 = 2 hours.
                StmDur(StormIndex) = X * Dur / 60
                If btnCum.IsChecked Then
                    Pt(StormIndex, X, 0) = Val(StormTable(X, 1))
                    Pr(StormIndex, X, 0) = Pt(StormIndex, X, 0) - Pt(StormIndex, X - 1, 0)
                Else
                    Pr(StormIndex, X, 0) = StormTable(X, 1)
                    Pt(StormIndex, X, 0) = Pt(StormIndex, X - 1, 0) + Pr(StormIndex, X, 0)
                End If
            End If
        Next X
        'check cumulative values
        Dim LastPt As Single = 0
        If StmDur(StormIndex) > 0 Then
            For X = 0 To Pts
                If Pt(StormIndex, X, 0) > LastPt Then
                    LastPt = Pt(StormIndex, X, 0)
                End If
            Next X
            If LastPt < 0.95 Or LastPt > 1.05 Then
                MsgBox("Warning: Cumulative precipitation values should add up to 1.")
                Exit Sub
            End If
        End If

        ' A table with no positive value leaves StmDur and StmTI at 0 and nothing is rebuilt.
        If StmDur(StormIndex) > 0 Then
            StmTI(StormIndex) = Dur
            CustomStorm()
            SetupStormTable()
            PlotStorm()
            INeedSaved.CustomStormFile = True
        End If

    End Sub

    Private Sub btnSaveStorm_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveStorm.Click
        SaveCustomDialog()
    End Sub

    ''' <summary>
    ''' Layout is a header line, GoMetric, then for each custom slot 21 to 30 its name, StmTI and
    ''' StmDur, followed by StmDur * 60 / StmTI cumulative and then as many incremental values, e.g.
    ''' 2 hours at 5 minutes gives 24 of each.
    ''' </summary>
    Sub SaveCustomStorm()
        Dim FNum As Integer

        Try
            FNum = FreeFile()
            FileOpen(FNum, CustomStormFilePath, OpenMode.Output)
            PrintLine(FNum, "VeldaTix Custom Design Storm File")
            PrintLine(FNum, GoMetric)
            For Y = 21 To 30
                PrintLine(FNum, DistName(Y))
                PrintLine(FNum, StmTI(Y))
                PrintLine(FNum, StmDur(Y))
                If StmTI(Y) > 0 And StmDur(Y) >= 0 Then
                    PrintLine(FNum, "Dimensionless Cumulative Values")
                    For X = 1 To StmDur(Y) * 60 / StmTI(Y)
                        WriteLine(FNum, Pt(Y, X, 0))
                    Next X
                    PrintLine(FNum, "Dimensionless Incremental Values")
                    For X = 1 To StmDur(Y) * 60 / StmTI(Y)
                        WriteLine(FNum, Pr(Y, X, 0))
                    Next X
                End If
            Next Y
            FileClose(FNum)        'Close data file

            ' The title, the save flag and the remembered path change only after the whole file
            ' has been written.
            Me.Title = "Storm Builder - " + CustomStormFilename
            INeedSaved.CustomStormFile = False
            My.Settings.CustomStormFilePathSetting = CustomStormFilePath

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(FNum)        'Close data file
        End Try
    End Sub

    Private Sub btnOpenStorm_Click(sender As Object, e As RoutedEventArgs) Handles btnOpenStorm.Click
        Dim myOFD As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()

        myOFD.DefaultExt = ".cds" ' Required file extension
        myOFD.Filter = "Custom Design Storm file (.cds)|*.cds" ' Optional file extensions
        If myOFD.ShowDialog() Then
            ' All ten custom slots are reset before reading, so a failed read leaves them empty
            ' and keeps the previous file name.
            For I As Integer = 21 To 30
                Y = 0
                For X = 0 To Pts
                    Pt(I, X, Y) = 0
                    Pr(I, X, Y) = 0
                Next X
                DistName(I) = "My Custom Storm " + Str(I - 20)
                StmDur(I) = 0
                StmTI(I) = 0
            Next I
            NoSolution = False
            OpenCustomStormFile(myOFD.FileName)
            If NoSolution = True Then
                NoSolution = False
                Exit Sub
            End If
            CustomStormFilename = IO.Path.GetFileName(myOFD.FileName)
            CustomStormFilePath = myOFD.FileName
            My.Settings.CustomStormFilePathSetting = CustomStormFilePath
            ' StormIndex is the loop variable because CustomStorm works on the current StormIndex;
            ' the user's selection is restored afterwards.
            Dim SI As Integer = StormIndex
            For StormIndex = 21 To 30
                CustomStorm()
            Next StormIndex
            StormIndex = SI
            SetupStormTable()
            PlotStorm()
            Me.Title = "Storm Builder - " + CustomStormFilename
        End If
    End Sub

    Private Sub btnStormClear_Click1(sender As Object, e As RoutedEventArgs) Handles btnStormClear.Click

        Msg = "Clear this storm?"
        Beep()
        If MsgBox(Msg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Clear Storm Data") = MsgBoxResult.Yes Then


            For X = 0 To StormTable.Rows.Count - 1
                StormTable(X, 1) = "0"
            Next X
            For Y = 0 To Idf
                For X = 0 To Pts
                    Pt(StormIndex, X, Y) = 0
                    Pr(StormIndex, X, Y) = 0
                Next X
            Next Y

            ' Str puts a leading space before a positive number, so the slot number follows two
            ' spaces.
            DistName(StormIndex) = "My Custom Storm " + Str(StormIndex - 20)
            StmDur(StormIndex) = 0
            StmTI(StormIndex) = 0

            SetupStormTable()
            StormTable.Focus()
            StormTable.Select(1, 1, True)

        End If

    End Sub

    ''' <summary>
    ''' Ending an edit in the second-to-last row appends a row, so a blank row always follows the
    ''' last used one; column 0 holds the time in hours, e.g. Dur = 5 and row 13 show 1.08.
    ''' </summary>
    Private Sub StormTable_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles StormTable.CellEditEnded
        Dim SR As Integer = StormTable.Selection.Row
        If SR = StormTable.Rows.Count - 2 Then
            StormTable.Rows.Add(New C1.WPF.FlexGrid.Row)
            StormTable.RowHeaders(SR + 1, 0) = Format(SR + 1, "0")
            StormTable(SR + 1, 0) = Format(Dur * (SR + 1) / 60, "0.00")
            StormTable(SR + 1, 1) = ""
        End If
    End Sub

    ''' <summary>
    ''' For the listed regions row 3 shows "Not required" instead of HrElev.
    ''' </summary>
    Private Sub cmb_DropDownClosed(sender As Object, e As EventArgs) Handles LocationCombo.DropDownClosed
        Dim dStr As String = LocationCombo.SelectedItem
        Select Case dStr
            Case "Colorado-2", "Idaho-1", "Idaho-3", "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5", _
                "Washington-2", "Washington-3", "Washington-4"
                NOAATable(3, 0) = "Not required"
                NOAATable(3, 1) = "Not required"
            Case Else
                NOAATable(3, 0) = Format(HrElev, GetFormat(HrElev))
                NOAATable(3, 1) = Format(HrElev, GetFormat(HrElev))
        End Select
    End Sub

    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As RoutedEventArgs) Handles btnPrint.Click
        Report.IDF = True
        Dim W As New PondReportWindow : W.ShowDialog()
        Report.IDF = False
    End Sub

    Private Sub btnStormPrint_Click(sender As Object, e As RoutedEventArgs) Handles btnStormPrint.Click
        If StormIndex > 0 Then
            Report.CustomStorm = True
            Dim W As PondReportWindow
            ' While printing all frequencies FIndex is set past the last column, Idf + 1, and is
            ' set back to 0 afterwards, not to its earlier value.
            If YearAll.IsChecked Then FIndex = Idf + 1
            MyOrigin = "WindowIDF" : W = New PondReportWindow
            W.ShowDialog()
            If YearAll.IsChecked Then FIndex = 0
            Report.CustomStorm = False
            MyOrigin = ""
        Else
            MsgBox("Please choose a design storm")
        End If
    End Sub

    ''' <summary>
    ''' The first line holds the time step in minutes and must be above 0 and at most 144; a
    ''' non-numeric line reads as 0 and is rejected.
    ''' </summary>
    Private Sub btnStormImport_Click(sender As Object, e As RoutedEventArgs) Handles btnStormImport.Click
        Dim FNum As Integer
        Dim FLine As String
        Dim TI As Integer
        Dim myOFD As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()

        myOFD.DefaultExt = "txt" ' Required file extension 
        myOFD.Filter = "Text documents (.txt)|*.txt|Comma separated files(.csv)|*.csv|Legacy cds files(.cds)|*.cds" ' Optional file extensions
        If myOFD.ShowDialog() Then

            Try
                Dim filepath As String = myOFD.FileName
                FNum = FreeFile()
                FileOpen(FNum, filepath, OpenMode.Input)
                FLine = LineInput(FNum)
                If Val(FLine) > 144 Or Val(FLine) <= 0 Then
                    Msg = "This file is in the wrong format."
                    MessageBox.Show(Msg, "Cannot Import this File", MessageBoxButton.OK, MessageBoxImage.Error)
                    FileClose(FNum)    'Close data file
                    Exit Sub
                End If
                TI = Val(FLine)
                X = 0
                ' At most Pts values are read, and reading stops early once the cumulative value
                ' reaches 1.
                Do While Not EOF(FNum)
                    If X < Pts Then
                        FLine = LineInput(FNum)
                        X = X + 1
                        If Me.btnCum.IsChecked Then
                            Pt(StormIndex, X, 0) = Val(FLine)
                            Pr(StormIndex, X, 0) = Pt(StormIndex, X, 0) - Pt(StormIndex, X - 1, 0)
                        Else
                            Pr(StormIndex, X, 0) = Val(FLine)
                            Pt(StormIndex, X, 0) = Pt(StormIndex, X - 1, 0) + Pr(StormIndex, X, 0)
                        End If
                        If Pt(StormIndex, X, 0) >= 1 Then Exit Do
                    Else
                        Exit Do
                    End If
                Loop
                FileClose(FNum)    'Close data file

                StmTI(StormIndex) = TI
                ' Duration in hours is values read times step, e.g. 24 values at 5 minutes give 2
                ' hours.
                StmDur(StormIndex) = X * TI / 60
                CustomStorm()
                SetupStormTable()
                PlotStorm()
                btnStormApply.Focus()
                INeedSaved.CustomStormFile = True

            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                FileClose(FNum)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Rows outside 2 to 36 leave StormIndex unchanged; rows 27 to 36 select the custom slots 21 to
    ''' 30.
    ''' </summary>
    Private Sub PrecipTable_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles PrecipTable.MouseUp

        Select Case PrecipTable.Selection.Row
            Case 2 To 8 : StormIndex = PrecipTable.Selection.Row - 1
            Case 9 To 15 : StormIndex = PrecipTable.Selection.Row - 2
            Case 16 To 20 : StormIndex = PrecipTable.Selection.Row - 3
            Case 21 To 23 : StormIndex = PrecipTable.Selection.Row - 4
            Case 24 To 26 : StormIndex = PrecipTable.Selection.Row - 5
            Case 27 To 36 : StormIndex = PrecipTable.Selection.Row - 6
        End Select

    End Sub

    ''' <summary>
    ''' Picking a tree item hides the chart and shows the item's text as the chart title.
    ''' </summary>
    Private Sub TreeSCS_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles TreeSCS.MouseUp
        StormChart.Visibility = Windows.Visibility.Hidden
        ChartTitleStorm.Content = sender.text
    End Sub

    Private Sub TreeIDF_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles TreeIDF.MouseUp
        StormChart.Visibility = Windows.Visibility.Hidden
        ChartTitleStorm.Content = sender.Text
    End Sub

    Private Sub TreeHuff1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles TreeHuff1.MouseUp
        StormChart.Visibility = Windows.Visibility.Hidden
        ChartTitleStorm.Content = sender.text
    End Sub

    Private Sub TreeHuff2_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles TreeHuff2.MouseUp
        StormChart.Visibility = Windows.Visibility.Hidden
        ChartTitleStorm.Content = sender.text
    End Sub

    Private Sub TreeHuff3_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles TreeHuff3.MouseUp
        StormChart.Visibility = Windows.Visibility.Hidden
        ChartTitleStorm.Content = sender.text
    End Sub

    Private Sub TreeCustom_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles TreeCustom.MouseUp
        StormChart.Visibility = Windows.Visibility.Hidden
        ChartTitleStorm.Content = sender.text
    End Sub

    Private Sub btnHelpIDF_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpIDF.Click
        GetHelp()
    End Sub

    Private Sub btnHelpPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpPrecip.Click
        GetHelp()
    End Sub

    Private Sub btnHelpStorm_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpStorm.Click
        GetHelp()
    End Sub

    ''' <summary>
    ''' Only one storm is active at a time, and the precipitation file is flagged for saving only
    ''' when a different storm was active before.
    ''' </summary>
    Private Sub MenuActivate_Click(sender As Object, e As RoutedEventArgs) Handles MenuActivate.Click
        For X = 1 To NoStorms
            If ActiveStorm(X) = True And X <> StormIndex Then INeedSaved.PrecipFile = True
            ActiveStorm(X) = False
        Next X
        ActiveStorm(StormIndex) = True
        For X = 1 To NoStorms
            ' Each storm 1 to NoStorms needs a tree item named Index01, Index02 and so on; a
            ' missing name makes T Nothing.
            Dim S As String = "Index" + Format(X, "00")
            Dim T As TreeViewItem = Me.FindName(S)
            If ActiveStorm(X) = True Then
                T.FontWeight = FontWeights.Bold
            Else
                T.FontWeight = FontWeights.Normal
            End If
        Next X
        SetUpPrecipTable()
    End Sub

End Class
