' Imports precipitation depth estimates from a text or CSV file into PrecipTable, and builds,
' edits, validates and saves design storms. The storm handlers share fields: StormIndex picks the
' storm, FIndex picks the frequency, Pt and Pr hold cumulative and incremental values per storm,
' point and frequency, and StmDur and StmTI hold each storm's length and time step. After either
' index changes, SetupStormTable and PlotStorm are called so the table and chart show the new
' selection. Applying an edited storm refills Pt and Pr and raises INeedSaved.CustomStormFile, and
' SaveCustomStorm writes storms 21 to NoStorms to CustomStormFilePath and clears that flag.
Imports System.IO
Imports System.Windows
Imports C1.WPF.FlexGrid
Partial Public Class WindowIDF
    Inherits Window

    ''' <summary>
    ''' Runs in two passes. The first pass finds the header that lists return periods and splits it
    ''' into ColVals. The second pass reads duration rows into fixed PrecipTable rows and stops
    ''' after the 24 row.
    ''' </summary>
    Private Sub btnPrecipImport_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecipImport.Click, MenuImportNOAAPrecip.Click, MenuImportBODPrecip.Click
        Dim i As Integer
        Dim FN As Integer
        Dim txtArr As String()
        Dim Dlg As New Microsoft.Win32.OpenFileDialog With {
            .DefaultExt = "txt",
            .Filter = "Text documents (.txt)|*.txt|Comma separated files(.csv)|*.csv"
        }
        Dim Result = Dlg.ShowDialog()

        If Result = True Then
            Dim filename As String = Dlg.FileName
            Try
                FN = FreeFile()
                FileOpen(FN, filename, OpenMode.Input)

                Dim CurrLine As String
                Dim ColVals() As String
                Dim GrpRow As GroupRow
                'Prepare the file for parsing
                Do Until EOF(FN)
                    CurrLine = LineInput(FN) 'Get the line
                    If LCase(CurrLine).Contains(LCase("Point precipitation frequency estimates")) Then
                        Do While Not CurrLine.StartsWith("PRECIPITATION FREQUENCY ESTIMATES")
                            CurrLine = LineInput(FN)
                            ' Intensity exports are refused here, so only depth values reach the
                            ' table.
                            If CurrLine = "Data type: Precipitation intensity" Then
                                Msg = "This file is in the wrong format." & Chr(13) & "Please export Data as Depth."
                                MsgBox(Msg, vbOKOnly + vbExclamation, "Import Error")
                                FileClose(FN)
                                Exit Sub
                            End If
                        Loop
                        CurrLine = LineInput(FN)
                        ' The line after the section heading holds the return periods. Its first
                        ' 22 characters are dropped before the split, and ColVals entries from
                        ' index 1 on are read as return periods.
                        CurrLine = CurrLine.Remove(0, 22)
                        ColVals = CurrLine.Split(","c)
                        Exit Do
                    Else
                        ColVals = CurrLine.Split(","c)
                        If Val(ColVals(0)) = 0 Then
                            Msg = "This file is in the wrong format."
                            MsgBox(Msg, vbOKOnly + vbExclamation, "Import Error")
                            FileClose(FN)
                            Exit Sub
                        Else
                            Exit Do
                        End If
                    End If
                Loop

                Dim lineChar As String
                Dim duration As Double
                Do Until EOF(FN)
                    lineChar = LineInput(FN)
                    ' Val reads the leading digits of the first two characters. For example,
                    ' "60-min" gives 60, "6-hr" gives 6 and "24-hr" gives 24. Durations that match
                    ' no Case below are skipped.
                    duration = Val(Strings.Left(lineChar, 2))
                    Select Case duration
                        Case 60
                            txtArr = lineChar.Split(","c)
                            ' Column X of the data line goes to the table column that
                            ' GetReturnPeriodIndex gives for the return period in header column X.
                            ' The loop stops once that column reaches Idf, so any later columns
                            ' are not read.
                            For X = 1 To Idf
                                i = GetReturnPeriodIndex(CInt(Val(ColVals(X))))
                                PrecipTable.Item(16, i) = txtArr(X)
                                If i = Idf Then Exit For
                            Next
                        Case 2
                            txtArr = lineChar.Split(","c)
                            For X = 1 To Idf
                                i = GetReturnPeriodIndex(CInt(Val(ColVals(X))))
                                PrecipTable.Item(17, i) = txtArr(X)
                                If i = Idf Then Exit For
                            Next
                        Case 3
                            txtArr = lineChar.Split(","c)
                            For X = 1 To Idf
                                i = GetReturnPeriodIndex(CInt(Val(ColVals(X))))
                                PrecipTable.Item(18, i) = txtArr(X)
                                If i = Idf Then Exit For
                            Next
                        Case 6
                            txtArr = lineChar.Split(","c)
                            For X = 1 To Idf
                                i = GetReturnPeriodIndex(CInt(Val(ColVals(X))))
                                ' A 6 value fills two rows, and a 24 value fills rows 3 to 7 and
                                ' row 25.
                                PrecipTable.Item(2, i) = txtArr(X)
                                PrecipTable.Item(19, i) = txtArr(X)
                                If i = Idf Then Exit For
                            Next
                        Case 12
                            txtArr = lineChar.Split(","c)
                            For X = 1 To Idf
                                i = GetReturnPeriodIndex(CInt(Val(ColVals(X))))
                                PrecipTable.Item(22, i) = txtArr(X)
                                If i = Idf Then Exit For
                            Next
                        Case 18
                            txtArr = lineChar.Split(","c)
                            For X = 1 To Idf
                                i = GetReturnPeriodIndex(CInt(Val(ColVals(X))))
                                PrecipTable.Item(24, i) = txtArr(X)
                                If i = Idf Then Exit For
                            Next
                        Case 24
                            txtArr = lineChar.Split(","c)
                            For X = 1 To Idf
                                i = GetReturnPeriodIndex(CInt(Val(ColVals(X))))
                                For Y = 3 To 7
                                    PrecipTable.Item(Y, i) = txtArr(X)
                                Next
                                PrecipTable.Item(25, i) = txtArr(X)
                                If i = Idf Then Exit For
                            Next
                            ' Reading ends after the 24 row, so any rows after it in the file are
                            ' ignored.
                            Exit Do
                    End Select
                Loop

                FileClose(FN)

                ' Groups are expanded so the imported values can be seen.
                For Each GrpRow In PrecipTable.Rows.OfType(Of GroupRow)()
                    GrpRow.IsCollapsed = False
                Next

                Msg = "Import was successful."
                MsgBox(Msg, vbOKOnly + vbInformation, "Import")
                BtnPrecipApply.Focus()
            Catch ex As Exception
                ' Failures such as a data line with fewer fields than the header are shown as a
                ' message. Any rows written before the failure stay in the table.
                MsgBox(ex.Message)
            Finally
                FileClose(FN)
            End Try
        End If
    End Sub


    'User can change the name of a custom storm

    'When user selects a different standard design storm from the TreeView, plot the data


    Private Sub Year005_Click(sender As Object, e As RoutedEventArgs) Handles Year005.Click
        ' FIndex 4 matches ActiveP(4), the flag that enables this button in SetupYearRadButs.
        FIndex = 4
        SetupStormTable()
        PlotStorm()
    End Sub


    Private Sub YearAll_Checked(sender As Object, e As RoutedEventArgs) Handles YearAll.Checked
        ' FIndex 0 is the All choice.
        FIndex = 0
        SetupStormTable()
        PlotStorm()
    End Sub

    'Set up enabled or disabled radio buttons based on aspects of precip design storms
    Private Sub SetupYearRadButs()
        ' Buttons Year001 to Year100 follow ActiveP(1) to ActiveP(8) in that order. A disabled
        ' button is dimmed to 0.65 opacity.
        Year001.IsEnabled = ActiveP(1)
        If ActiveP(1) = False Then
            Year001.Opacity = 0.65
        Else
            Year001.Opacity = 1
        End If
        Year002.IsEnabled = ActiveP(2)
        If ActiveP(2) = False Then
            Year002.Opacity = 0.65
        Else
            Year002.Opacity = 1
        End If
        Year003.IsEnabled = ActiveP(3)
        If ActiveP(3) = False Then
            Year003.Opacity = 0.65
        Else
            Year003.Opacity = 1
        End If
        Year005.IsEnabled = ActiveP(4)
        If ActiveP(4) = False Then
            Year005.Opacity = 0.65
        Else
            Year005.Opacity = 1
        End If
        Year010.IsEnabled = ActiveP(5)
        If ActiveP(5) = False Then
            Year010.Opacity = 0.65
        Else
            Year010.Opacity = 1
        End If
        Year025.IsEnabled = ActiveP(6)
        If ActiveP(6) = False Then
            Year025.Opacity = 0.65
        Else
            Year025.Opacity = 1
        End If
        Year050.IsEnabled = ActiveP(7)
        If ActiveP(7) = False Then
            Year050.Opacity = 0.65
        Else
            Year050.Opacity = 1
        End If
        Year100.IsEnabled = ActiveP(8)
        If ActiveP(8) = False Then
            Year100.Opacity = 0.65
        Else
            Year100.Opacity = 1
        End If
    End Sub

    Public Sub RebuildStorms()

        Dim SaveStormIndex As Integer
        Dim SaveFIndex As Integer

        ' The two indices are saved before BuildStormArrays runs and restored after it, so the
        ' table and plot show the storm and frequency that were selected before the rebuild.
        SaveStormIndex = StormIndex
        SaveFIndex = FIndex

        BuildStormArrays()

        StormIndex = SaveStormIndex
        FIndex = SaveFIndex

        SetupStormTable()
        PlotStorm()

    End Sub


    Private Sub btnInc_Click(sender As Object, e As RoutedEventArgs) Handles btnInc.Click
        ' Year000 is checked first so that the All button is not left checked while it is hidden.
        If YearAll.IsChecked = True Then Year000.IsChecked = True
        YearAll.Visibility = Visibility.Hidden
        PlotStorm()
        SetupStormTable()
    End Sub

    Private Sub btnStormApply_Click(sender As Object, e As RoutedEventArgs) Handles btnStormApply.Click
        Dim M As Integer
        Dim N As Integer

        ' The stored storm is kept so that a table refused below can put it back.
        Dim OldPt As Single(,,) = Pt.Clone()
        Dim OldPr As Single(,,) = Pr.Clone()
        Dim OldDur As Single = StmDur(StormIndex)
        Dim OldTI As Integer = StmTI(StormIndex)

        ' Every frequency column of this storm is cleared, but only column 0 is refilled from the
        ' table below.
        For Y = 0 To Idf
            For X = 0 To Pts
                Pt(StormIndex, X, Y) = 0
                Pr(StormIndex, X, Y) = 0
            Next
        Next

        StmDur(StormIndex) = 0
        StmTI(StormIndex) = 0

        'Populate the the precip incremental and cumulative arrays
        M = StormTable.Rows.Count - 1
        ' Table row X is time step X. StmDur ends as the time of the last row with a positive
        ' value, in hours. For example, Dur 5 with the last positive value in row 24 gives 24 × 5
        ' / 60 = 2.0 hours.
        For X = 1 To M
            If Val(StormTable.Item(X, 1)) > 0 Then
                StmDur(StormIndex) = X * Dur / 60.0#

                ' In cumulative mode, Pr is the step from the previous total: entries 0.3 and 0.7
                ' give Pr values 0.3 and 0.4. In incremental mode, Pt is the running sum of the
                ' entries.
                If btnCum.IsChecked Then
                    Pt(StormIndex, X, 0) = Val(StormTable.Item(X, 1))
                    Pr(StormIndex, X, 0) = Pt(StormIndex, X, 0) - Pt(StormIndex, X - 1, 0)
                Else
                    Pr(StormIndex, X, 0) = StormTable.Item(X, 1)
                    Pt(StormIndex, X, 0) = Pt(StormIndex, X - 1, 0) + Pr(StormIndex, X, 0)
                End If
            ElseIf X <= Pts Then
                ' A skipped row adds nothing but keeps the running total for the rows after it. The
                ' always empty last row may lie one past the Pts rows that Pt holds.
                Pt(StormIndex, X, 0) = Pt(StormIndex, X - 1, 0)
            End If
        Next

        ' The largest cumulative value must fall between 0.95 and 1.05. When it does not, the
        ' stored storm is put back as it was and the grid keeps the edited values.
        If StmDur(StormIndex) > 0 Then
            ' The check uses the largest Pt value in column 0. For example, a storm peaking at
            ' 0.97 passes and one peaking at 0.90 is put back.
            Dim tPrecip As Single = 0
            N = Pts
            For X = 0 To N
                If Pt(StormIndex, X, 0) > tPrecip Then tPrecip = Pt(StormIndex, X, 0)
            Next
            If tPrecip < 0.95 Or tPrecip > 1.05 Then
                MsgBox("Warning: Cumulative precipitation values should add up to 1.")
                Pt = OldPt : Pr = OldPr : StmDur(StormIndex) = OldDur : StmTI(StormIndex) = OldTI
                Exit Sub
            End If
        End If


        ' When no row holds a positive value, StmDur stays 0. The storm is then left cleared, and
        ' it is neither redrawn nor marked for saving.
        If StmDur(StormIndex) > 0 Then
            ' The storm's time step is taken from the current table step Dur, so saving writes
            ' StmDur × 60 / Dur points.
            StmTI(StormIndex) = Dur
            CustomStorm()
            SetupStormTable()
            PlotStorm()
            INeedSaved.CustomStormFile = True
        End If
    End Sub


    ''' <summary>
    ''' Writes a title line and GoMetric, then for each storm from 21 to NoStorms its name, time
    ''' step and duration. When the time step is positive and the duration is not negative, the
    ''' cumulative values follow and then the incremental values, from point 1 on.
    ''' </summary>
    Public Sub SaveCustomStorm()

        Dim FN As Integer
        Dim M As Integer

        Try
            FN = FreeFile()
            FileOpen(FN, CustomStormFilePath, OpenMode.Output)
            PrintLine(FN, "VeldaTix Custom Design Storm File")
            PrintLine(FN, GoMetric)
            M = NoStorms
            For Y = 21 To M
                PrintLine(FN, DistName(Y))
                PrintLine(FN, StmTI(Y))
                PrintLine(FN, StmDur(Y))
                If StmTI(Y) > 0 And StmDur(Y) >= 0 Then
                    PrintLine(FN, "Dimensionless Cumulative Values")
                    ' The count is the duration in minutes over the step. For example, 2 hours at
                    ' a 5-minute step gives 120 / 5 = 24 values in each list.
                    For X = 1 To CInt((StmDur(Y) * 60) / StmTI(Y))
                        WriteLine(FN, Pt(Y, X, 0))
                    Next
                    PrintLine(FN, "Dimensionless Incremental Values")
                    For X = 1 To CInt((StmDur(Y) * 60) / StmTI(Y))
                        WriteLine(FN, Pr(Y, X, 0))
                    Next
                End If
            Next
            FileClose(FN)

            ' The title, the save flag and the stored path setting are updated only after the
            ' whole file has been written without error.
            Title = "Storm Builder - " & CustomStormFilename

            INeedSaved.CustomStormFile = False
            My.Settings.CustomStormFilePathSetting = CustomStormFilePath

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(FN)
        End Try
    End Sub


    Private Sub StormTable_CellEditEnded(sender As Object, e As C1.WPF.FlexGrid.CellEditEventArgs) Handles StormTable.CellEditEnded
        Dim R As Integer
        R = StormTable.Selection.Row
        ' Ending an edit on the second-to-last row adds a row, so an empty row always follows the
        ' rows in use.
        If R = StormTable.Rows.Count - 2 Then
            StormTable.Rows.Add(New Row())
            StormTable.RowHeaders.Item(R + 1, 0) = Format(R + 1, "0")
            ' The new row's time column is its step count times Dur, in hours. For example, Dur 5
            ' at row 13 gives 65 / 60, shown as "1.08".
            StormTable.Item(R + 1, 0) = Format(Dur * (R + 1) / 60.0#, "0.00")
            StormTable.Item(R + 1, 1) = ""
        End If
    End Sub

    'User can select new location from drop down menu of states
    Private Sub cmb_DropDownClosed(ByVal sender As Object, ByVal e As EventArgs) Handles StateRegionBox.DropDownClosed
        Dim CurrentState As String
        CurrentState = CStr(StateRegionBox.SelectedItem)
        ' For the listed regions, row 3 of NOAATable shows "Not required" in both columns. Every
        ' other region shows HrElev there, formatted by GetFormat.
        Select Case CurrentState
            Case "Washington-2", "Washington-3", "Washington-4"
                NOAATable.Item(3, 0) = "Not required"
                NOAATable.Item(3, 1) = "Not required"
            Case "Colorado-2", "Oregon-2", "Oregon-3", "Oregon-4", "Oregon-5", "Idaho-1", "Idaho-3"
                NOAATable.Item(3, 0) = "Not required"
                NOAATable.Item(3, 1) = "Not required"
            Case Else
                NOAATable.Item(3, 0) = Format(HrElev, GetFormat(HrElev))
                NOAATable.Item(3, 1) = Format(HrElev, GetFormat(HrElev))
        End Select
    End Sub


    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnPrint.Click
        ' Report.IDF is true only while the modal report window is open. It is reset when
        ' ShowDialog returns.
        Report.IDF = True
        Dim PrintDialog As New PondReportWindow
        PrintDialog.ShowDialog()
        Report.IDF = False
    End Sub

End Class
