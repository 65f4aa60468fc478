' Handlers for a design-storm window: they print the selected storm through a modal report
' preview, import a storm's rainfall series from a file, pick a storm from the precipitation
' table, mark the active storm, and export charts and grids to files. StormIndex, which
' PrecipTable_MouseUp sets from the clicked row, gates printing and importing and chooses the
' storm slot that import writes. Import fills the shared Pt and Pr arrays and then calls
' CustomStorm, SetupStormTable and PlotStorm in that order. Flags on INeedSaved record which data
' has changed.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Partial Public Class WindowIDF
    Inherits System.Windows.Window


    Private Sub btnStormPrint_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnStormPrint.Click
        ' The report settings are set only while ShowDialog blocks, so the preview reads them
        ' during its run; afterwards CustomStorm, FIndex and MyOrigin are reset. With YearAll
        ' checked, FIndex is Idf + 1 during the preview and 0 after it.
        If StormIndex > 0 Then
            Report.CustomStorm = True
            If YearAll.IsChecked = True Then FIndex = Idf + 1
            MyOrigin = "WindowIDF"
            Dim MyReportPreview As New PondReportWindow
            MyReportPreview.ShowDialog()
            If YearAll.IsChecked = True Then FIndex = 0
            Report.CustomStorm = False
            MyOrigin = ""
        Else
            MsgBox("Please choose a design storm")
        End If
    End Sub

    Private Sub btnStormImport_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnStormImport.Click

        If Not StormIndex > 0 Then
            MsgBox("Please choose a design storm")
            Exit Sub
        End If

        Dim FID As Integer
        Dim dlg As New Microsoft.Win32.OpenFileDialog
        dlg.DefaultExt = "txt" ' Required file extension 
        dlg.Filter = "Text documents (.txt)|*.txt|Comma separated files(.csv)|*.csv|Legacy cds files(.cds)|*.cds"
        ' ShowDialog returns a nullable Boolean, so a cancelled or closed dialog fails the test
        ' below and nothing is read.
        Dim result? As Boolean = dlg.ShowDialog()

        If result = True Then
            Try
                Dim FileName As String = dlg.FileName
                FID = FreeFile()
                Dim TI As Integer
                Dim Line As String
                FileOpen(FID, FileName, OpenMode.Input)
                Line = LineInput(FID)
                ' The first line must be a number above 0 and at most 60. Val gives 0 for text
                ' that does not start with a number, so such a header is rejected.
                If Val(Line) > 60 Or Val(Line) <= 0 Then
                    Msg = "This file is in the wrong format."
                    MsgBox(Msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Import Error")
                    FileClose(FID)
                    Exit Sub
                End If
                TI = CInt(Val(Line))
                ' X starts at 0 and each value is stored at X + 1. Slot 0 is never written here
                ' and acts as the previous point for the first value.
                X = 0
                Do While EOF(FID) <> True
                    If X >= Pts Then Exit Do
                    Line = LineInput(FID)
                    X += 1
                    If btnCum.IsChecked = True Then
                        Pt(StormIndex, X, 0) = Val(Line)
                        Pr(StormIndex, X, 0) = Pt(StormIndex, X, 0) - Pt(StormIndex, X - 1, 0)
                    Else
                        Pr(StormIndex, X, 0) = Val(Line)
                        Pt(StormIndex, X, 0) = Pt(StormIndex, X - 1, 0) + Pr(StormIndex, X, 0)
                    End If
                    If Pt(StormIndex, X, 0) >= 1.0 Then Exit Do
                Loop
                FileClose(FID)
                StmTI(StormIndex) = TI
                ' The duration counts only the values stored. For example, 24 values with a header
                ' of 15 give 24 * 15 / 60 = 6.
                StmDur(StormIndex) = X * TI / 60.0
                ' These three calls run only after the arrays and StmTI/StmDur are filled, so the
                ' table and plot show the imported values.
                CustomStorm()
                SetupStormTable()
                PlotStorm()
                btnStormApply.Focus()

                INeedSaved.CustomStormFile = True
            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                FileClose(FID)
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Each row band subtracts an offset one larger than the band before, so row 2 gives storm 1
    ''' and row 36 gives storm 30. Rows outside 2 to 36 leave StormIndex unchanged.
    ''' </summary>
    Private Sub PrecipTable_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles PrecipTable.MouseUp
        Select Case PrecipTable.Selection.Row
            Case 2 To 8
                StormIndex = PrecipTable.Selection.Row - 1
            Case 9 To 15
                StormIndex = PrecipTable.Selection.Row - 2
            Case 16 To 20
                StormIndex = PrecipTable.Selection.Row - 3
            Case 21 To 23
                StormIndex = PrecipTable.Selection.Row - 4
            Case 24 To 26
                StormIndex = PrecipTable.Selection.Row - 5
            Case 27 To 36
                StormIndex = PrecipTable.Selection.Row - 6
        End Select
    End Sub


#Region "Ribbon"
    Private Sub MenuActivate_Click(sender As Object, e As RoutedEventArgs) Handles MenuActivate.Click
        ' PrecipFile is flagged only when a different storm was active before. Every storm is
        ' cleared and then only the selected one is set active.
        For X = 1 To NoStorms
            If ActiveStorm(X) And Not (X = StormIndex) Then          'must turn off all other storms if activated storm is different from previous storm
                INeedSaved.PrecipFile = True                            ' then precip file has changed
            End If

            ActiveStorm(X) = False
        Next
        ActiveStorm(StormIndex) = True  'set active storm to be the one that is selected
        For X = 1 To NoStorms
            ' Tree items are looked up by the names "Index01", "Index02" and so on, so each storm
            ' number needs a TreeViewItem with a matching name. The active storm is shown in bold.
            Dim item As String = "Index" + Format(X, "00")
            Dim ti As Controls.TreeViewItem = CType(Me.FindName(item), TreeViewItem)
            If ActiveStorm(X) = True Then ti.FontWeight = FontWeights.Bold Else ti.FontWeight = FontWeights.Normal
        Next

        SetUpPrecipTable()
    End Sub

#End Region

#Region "Exporting"
    Private Sub MenuSaveStorm_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveStorm.Click

        Dim dlg As New Microsoft.Win32.SaveFileDialog
        dlg.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"
        Dim result? As Boolean = dlg.ShowDialog()

        If result = True Then
            Using file = dlg.OpenFile()
                ' The image format follows the file name ending, and any other name is written
                ' as PNG.
                If dlg.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then
                    C1.WPF.C1Chart.Extended.Export.SaveImage(StormChart, file, C1.WPF.C1Chart.Extended.ImageFormat.Jpeg)
                ElseIf dlg.SafeFileName.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase) Then
                    C1.WPF.C1Chart.Extended.Export.SaveImage(StormChart, file, C1.WPF.C1Chart.Extended.ImageFormat.Bmp)
                Else
                    C1.WPF.C1Chart.Extended.Export.SaveImage(StormChart, file, C1.WPF.C1Chart.Extended.ImageFormat.Png)
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' This uses the same dialog and extension rule as MenuSaveStorm, applied to IDFChart.
    ''' </summary>
    Private Sub MenuSaveIDF_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveIDF.Click
        Dim dlg As New Microsoft.Win32.SaveFileDialog
        dlg.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"

        Dim result? As Boolean = dlg.ShowDialog()

        If result = True Then
            Using file = dlg.OpenFile()
                If dlg.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then
                    C1.WPF.C1Chart.Extended.Export.SaveImage(IDFChart, file, C1.WPF.C1Chart.Extended.ImageFormat.Jpeg)
                ElseIf dlg.SafeFileName.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase) Then
                    C1.WPF.C1Chart.Extended.Export.SaveImage(IDFChart, file, C1.WPF.C1Chart.Extended.ImageFormat.Bmp)
                Else
                    C1.WPF.C1Chart.Extended.Export.SaveImage(IDFChart, file, C1.WPF.C1Chart.Extended.ImageFormat.Png)
                End If
            End Using
        End If

    End Sub

    ''' <summary>
    ''' The grid is found by name inside MainGrid. A .csv or .txt ending picks that format, and any
    ''' other name is saved as HTML.
    ''' </summary>
    Sub ExportGrid(Gridname As String)
        Dim tGrid As C1.WPF.FlexGrid.C1FlexGrid
        tGrid = MainGrid.FindName(Gridname)

        Dim dlg As New Microsoft.Win32.SaveFileDialog
        dlg.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"
        Dim result? As Boolean = dlg.ShowDialog()

        If result = True Then
            Using file = dlg.OpenFile()
                If dlg.SafeFileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                    tGrid.Save(file, FileFormat.Csv)
                ElseIf dlg.SafeFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then
                    tGrid.Save(file, FileFormat.Text)
                Else
                    tGrid.Save(file, FileFormat.Html)
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The storm grid and the IDF grid share ExportGrid and differ only in the grid name passed to
    ''' it.
    ''' </summary>
    Private Sub MenuExportStormGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportStormGrid.Click
        ExportGrid("StormTable")
    End Sub
    Private Sub MenuExportIDFGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportIDFGrid.Click
        ExportGrid("IDFTable")
    End Sub
#End Region

End Class
