Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports VeldaTix.CollectionViewFlex
Partial Public Class WindowIDF
    Inherits System.Windows.Window


    ''' <summary>
    ''' Clicking the cumulative toggle makes the all-years option visible, then redraws the chart
    ''' and rebuilds the table in whichever mode the toggle is now in.
    ''' </summary>
    Private Sub btnCum_Click(sender As Object, e As RoutedEventArgs) Handles btnCum.Click
        YearAll.Visibility = Windows.Visibility.Visible
        PlotStorm()
        SetupStormTable()
    End Sub


    Private Sub btnSaveStorm_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveStorm.Click
        SaveCustomDialog()
    End Sub


    Private Sub btnOpenStorm_Click(sender As Object, e As RoutedEventArgs) Handles btnOpenStorm.Click
        Dim myOFD As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()

        myOFD.DefaultExt = ".cds" ' Required file extension
        myOFD.Filter = "Custom Design Storm file (.cds)|*.cds" ' Optional file extensions
        ' ShowDialog returns a nullable Boolean, and a cancelled or closed dialog gives False, so
        ' nothing is reset.
        If myOFD.ShowDialog() Then
            ' All ten custom slots are reset before reading; a file refused for its units puts the
            ' earlier storms back and keeps the previous file name.
            Dim OldPt As Object = Pt.Clone()
            ' Each Clone makes a new array, so zeroing the live arrays below leaves these copies
            ' holding the earlier values for the rollback.
            Dim OldPr As Object = Pr.Clone()
            Dim OldDistName As Object = DistName.Clone()
            Dim OldStmDur As Object = StmDur.Clone()
            Dim OldStmTI As Object = StmTI.Clone()
            ' Only return-period index 0 is zeroed here, and X runs from 0 to Pts inclusive, so
            ' row 0 of each custom slot is reset too.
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
            ' NoSolution is a shared flag that OpenCustomStormFile sets when it refuses the file.
            ' It is cleared first so an earlier failure can't trigger a rollback here.
            NoSolution = False
            OpenCustomStormFile(myOFD.FileName)
            If NoSolution = True Then
                NoSolution = False
                ' The clones are typed Object, and assigning them back converts them to the
                ' arrays' declared types at run time.
                Pt = OldPt
                Pr = OldPr
                DistName = OldDistName
                StmDur = OldStmDur
                StmTI = OldStmTI
                Exit Sub
            End If
            ' The name, path and saved setting change only after a successful read, so a refused
            ' file leaves them pointing at the previous file.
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
            ' The table and chart are rebuilt after the original selection is restored, so they
            ' show the storm the user had chosen.
            SetupStormTable()
            PlotStorm()
            Me.Title = "Storm Builder - " + CustomStormFilename
        End If
    End Sub

    ''' <summary>
    ''' Only the selected storm is cleared. Its name is rebuilt with custom-slot numbering, so slot
    ''' 23 becomes "My Custom Storm  3".
    ''' </summary>
    Private Sub btnStormClear_Click1(sender As Object, e As RoutedEventArgs) Handles btnStormClear.Click

        Msg = "Clear this storm?"
        Beep()
        If MsgBox(Msg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Clear Storm Data") = MsgBoxResult.Yes Then


            ' Column 1 of every table row is set to the text "0", so the grid shows the cleared
            ' values before it is rebuilt.
            For X = 0 To StormTable.Rows.Count - 1
                StormTable(X, 1) = "0"
            Next X
            ' Unlike the file reset, every return period from 0 to Idf is zeroed.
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

            ' The table is rebuilt from the zeroed arrays, then focus moves to the cell at row 1,
            ' column 1.
            SetupStormTable()
            StormTable.Focus()
            StormTable.Select(1, 1, True)

        End If

    End Sub


    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub


    ''' <summary>
    ''' Picking a tree item hides the chart and shows the item's text as the chart title.
    ''' </summary>
    Private Sub TreeSCS_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles TreeSCS.MouseUp
        ' Text is looked up on sender at run time because sender is Object. The lookup ignores
        ' case, so text and Text behave the same, but sender must expose such a member.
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

    ''' <summary>
    ''' All three help buttons call GetHelp with no argument, so they behave identically.
    ''' </summary>
    Private Sub btnHelpIDF_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpIDF.Click
        GetHelp()
    End Sub

    Private Sub btnHelpPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpPrecip.Click
        GetHelp()
    End Sub

    Private Sub btnHelpStorm_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpStorm.Click
        GetHelp()
    End Sub


End Class
