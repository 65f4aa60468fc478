Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid

Partial Public Class WindowIDF
    Inherits System.Windows.Window

#Region "Precipitation Tab"

    Private Sub Btn4Import_Click(sender As Object, e As RoutedEventArgs) Handles Btn4Import.Click

        Dim i As Integer
        Dim Y As Integer

        Dim FileImport As New OpenFileDialog
        FileImport.DefaultExt = "txt"
        FileImport.Filter = "Text documents (.txt)|*.txt|Comma separated files(.csv)|*.csv"
        Dim FileOpened = FileImport.ShowDialog()

        If FileOpened = True Then

            Try
                Dim IR As String
                Dim ASplit() As String
                Dim LineIn As String

                IR = FileImport.FileName
                Y = FreeFile()
                FileOpen(Y, IR, OpenMode.Input)

                'Find the Return Periods given
                Do While Not EOF(Y) = True
                    LineIn = LineInput(Y)
                    If LCase(LineIn).Contains(LCase("Point precipitation frequency estimates")) Then
                        ' Skips ahead to the row that starts with "PRECIPITATION FREQUENCY
                        ' ESTIMATES". If that row never appears, LineInput reads past the end of
                        ' the file and the error is shown by the Catch below.
                        Do Until LineIn.StartsWith("PRECIPITATION FREQUENCY ESTIMATES")
                            LineIn = LineInput(Y)
                            ' A depth export is rejected here because the grid is filled with
                            ' intensities.
                            If LineIn = "Data type: Precipitation depth" Then
                                Msg = "This file is in the wrong format." + Chr(13) + "Please export Data as Intensity."
                                MsgBox(Msg, MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.YesNo, "Import Error")
                                FileClose(Y)
                                Exit Sub
                            End If
                        Loop
                        ' The row after the marker lists the return periods that head each data
                        ' column.
                        LineIn = LineInput(Y)
                        ' Drops the first 22 characters before splitting. ASplit(X) must stay
                        ' aligned with field X of each data row. A line shorter than 22 characters
                        ' throws and ends in the Catch.
                        LineIn = LineIn.Remove(0, 22)

                        ASplit = LineIn.Split(",")

                        Exit Do
                    Else
                        ' Without the banner, the first line itself is taken as the return-period
                        ' row. A first field that is blank or not numeric gives Val 0, and the
                        ' file is rejected.
                        ASplit = LineIn.Split(",")
                        If Val(ASplit(0)) = 0 Then
                            Msg = "This file is in the wrong format."
                            MsgBox(Msg, MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.YesNo, "Import Error")
                            FileClose(Y)
                            Exit Sub

                        End If
                        Exit Do
                    End If
                Loop

                'Import the data
                Dim Duration As Double
                Dim RSplit() As String

                Do While Not EOF(Y) = True
                    LineIn = LineInput(Y)
                    ' Only the first two characters are read. For example, "5-min" gives 5 and
                    ' "15-min" gives 15, while "10-min" gives 10 and is not one of the kept
                    ' durations, so that row is skipped.
                    Duration = CDbl(Val(Strings.Left(LineIn, 2)))
                    If Duration = 5 Then
                        RSplit = LineIn.Split(",")
                        For X = 1 To Idf
                            ' Each value is placed by its return period's index, not by its
                            ' position in the file. A header listing periods in another order
                            ' still fills the right columns.
                            i = GetReturnPeriodIndex(Val(ASplit(X)))
                            ExistingIDFTable(0, i - 1) = RSplit(X)
                            ' Once the last index is filled, any further columns in the row are
                            ' ignored.
                            If i = Idf Then Exit For
                        Next
                    ElseIf Duration = 15 Then
                        RSplit = LineIn.Split(",")
                        For X = 1 To Idf
                            i = GetReturnPeriodIndex(Val(ASplit(X)))
                            ExistingIDFTable(1, i - 1) = RSplit(X)
                            If i = Idf Then Exit For
                        Next
                    ElseIf Duration = 30 Then
                        RSplit = LineIn.Split(",")
                        For X = 1 To Idf
                            i = GetReturnPeriodIndex(Val(ASplit(X)))
                            ExistingIDFTable(2, i - 1) = RSplit(X)
                            If i = Idf Then Exit For
                        Next
                    ElseIf Duration = 60 Then
                        RSplit = LineIn.Split(",")
                        For X = 1 To Idf
                            i = GetReturnPeriodIndex(Val(ASplit(X)))
                            ExistingIDFTable(3, i - 1) = RSplit(X)
                            If i = Idf Then Exit For
                        Next
                        ' Reading stops at the 60-minute row, so the 5, 15 and 30 rows must come
                        ' before it in the file.
                        Exit Do
                    End If

                Loop

                ' Finish Up
                FileClose(Y)

                Msg = "Import was successful."
                MsgBox(Msg, MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.YesNo, "Import")
                ' Only Apply is left enabled, so the imported values must be applied before moving
                ' on.
                Btn4Apply.IsEnabled = True
                Btn4Finish.IsEnabled = False
                Btn4Next.IsEnabled = False
                Btn4Apply.Focus()

            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                FileClose(Y)
            End Try
        End If
    End Sub

#End Region

#Region "Save / Open"

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        SaveIDFDialog()
    End Sub

    Public Sub SaveIDFCurves()
        Dim FNum As Integer

        Try
            FNum = FreeFile()
            ' Write to .idf file
            FileOpen(FNum, IDFFilePath, OpenMode.Output)
            ' The line order here is the file layout: header, units, method, type, title, equation
            ' text, Idf coefficient rows, a label, then Idf intensity rows.
            PrintLine(FNum, "VeldaTix IDF File")
            PrintLine(FNum, GoMetric)
            PrintLine(FNum, IDFDevMethod)
            PrintLine(FNum, IdfType)
            PrintLine(FNum, ChartTitle.Text)
            ' Any IdfType other than FHA or Poly writes no equation lines, so the coefficient rows
            ' follow the title directly.
            Select Case IdfType
                Case "FHA"
                    PrintLine(FNum, "I = B/(Tc + D)^E)")
                    PrintLine(FNum, "Equation Coefficients = B, D, E, n/a")
                Case "Poly"
                    PrintLine(FNum, "I = A + BX + CX^2 + DX^3")
                    PrintLine(FNum, "Equation Coefficients = A, B, C, D")

            End Select

            For X = 1 To Idf
                ' WriteLine writes comma-separated fields with strings quoted, unlike the
                ' PrintLine text lines above.
                WriteLine(FNum, Cf(X), CoeffB(X), CoeffD(X), CoeffE(X), CoeffF(X))
            Next

            PrintLine(FNum, "Intermediate Intensity Values = 5-min, 15-min, 30-min, 60-min")

            For X = 1 To Idf
                WriteLine(FNum, Min5(X), Min15(X), Min30(X), Min60(X))
            Next

            FileClose(FNum)
            ' The title, saved flag and path setting change only after the file closes without
            ' error. A failed write leaves the file marked unsaved.
            Me.Title = "Rainfall Wizard - " + IdfFilename
            IDFChartTitle = ChartTitle.Text
            INeedSaved.IDFFile = False
            My.Settings.IDFFilePathSetting = IDFFilePath

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(FNum)
        End Try

    End Sub

#End Region

    ' --------------------------------------------------------------------------
    ' Menu Handlers
    ' --------------------------------------------------------------------------

#Region "Menu Handlers"

    Private Sub btnSavePrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnSavePrecip.Click
        SavePrecipDialog()
    End Sub

    Public Sub SavePrecipFile()
        Dim FNum As Integer

        Try
            FNum = FreeFile()

            ' Write to .pcp file
            FileOpen(FNum, PrecipFilePath, OpenMode.Output)
            PrintLine(FNum, "VeldaTix Precipitation File")
            PrintLine(FNum, GoMetric)

            For Y = 1 To NoStorms
                PrintLine(FNum, DistName(Y))
                PrintLine(FNum, StmDur(Y))
                PrintLine(FNum, ActiveStorm(Y))
                For X = 1 To Idf
                    ' ActiveP does not depend on Y, so the same row of values is written again for
                    ' every storm.
                    PrintLine(FNum, ActiveP(X))
                    WriteLine(FNum, Precip(Y, X))
                Next
            Next

            'Finish Up
            FileClose(FNum)

            Me.Title = "Precipitation Manager - " + PrecipFilename
            INeedSaved.PrecipFile = False
            My.Settings.PrecipFilePathSetting = PrecipFilePath
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(FNum)
        End Try


    End Sub

    Private Sub btnOpen_Click(sender As Object, e As RoutedEventArgs) Handles btnOpen.Click

        Dim OpenStudyFile = New OpenFileDialog()
        OpenStudyFile.DefaultExt = ".idf"
        OpenStudyFile.Filter = "Rainfall file (.idf)|*.idf"
        Dim OpenSuccess = OpenStudyFile.ShowDialog()

        If OpenSuccess = True Then
            ' The file is read before the name, path and chart title are updated. The tables and
            ' chart are then rebuilt from what it loaded.
            OpenIDFFile(OpenStudyFile.FileName)

            IdfFilename = System.IO.Path.GetFileName(OpenStudyFile.FileName)
            IDFFilePath = OpenStudyFile.FileName
            RebuildStorms()
            PlotIDF()
            SetupIDFTable()

            Me.Title = "Rainfall Wizard - " + IdfFilename
            ChartTitle.Text = IDFChartTitle
            My.Settings.IDFFilePathSetting = IDFFilePath
        End If

    End Sub

    Private Sub btnOpenPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnOpenPrecip.Click

        Dim OpenPrecipDialog = New OpenFileDialog()
        OpenPrecipDialog.DefaultExt = ".pcp"
        OpenPrecipDialog.Filter = "Precipitation file (.pcp)|*.pcp"
        Dim OpenSuccess = OpenPrecipDialog.ShowDialog()

        If OpenSuccess = True Then
            OpenPrecipFile(OpenPrecipDialog.FileName)

            PrecipFilename = System.IO.Path.GetFileName(OpenPrecipDialog.FileName)
            PrecipFilePath = OpenPrecipDialog.FileName
            My.Settings.PrecipFilePathSetting = PrecipFilePath

            RebuildStorms()
            SetUpPrecipTable()

            Me.Title = "Precipitation Manager - " + PrecipFilename
            SetupYearRadButs()

        End If

    End Sub

    Private Sub btnPrecipPrint_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecipPrint.Click

        Dim testreport As New CustomStormDialog

        ' The flag is set only while the modal dialog is open and is cleared once it closes.
        Report.Precipitation = True
        testreport.ShowDialog()
        Report.Precipitation = False

    End Sub

#End Region

#Region "Precip Table Final"

    Private Sub BtnPrecipApply_Click(sender As Object, e As RoutedEventArgs) Handles BtnPrecipApply.Click

        ' Grid row 0 holds ActiveP and column 0 holds each storm's active flag. Grid rows map to
        ' storm numbers in groups, skipping rows 1, 8, 15, 20, 23 and 26. The offset grows by one
        ' per group, so grid row 16 becomes storm 13 and grid row 27 becomes storm 21.
        For X = 1 To Idf
            ActiveP(X) = PrecipTable(0, X)

            'Small
            For Y = 2 To 7
                Precip(Y - 1, X) = Val(PrecipTable(Y, X))
                ActiveStorm(Y - 1) = PrecipTable(Y, 0)
            Next Y
            'Medium
            For Y = 9 To 14
                ActiveStorm(Y - 2) = PrecipTable(Y, 0)
            Next Y
            'Large
            For Y = 16 To 19
                Precip(Y - 3, X) = Val(PrecipTable(Y, X))
                ActiveStorm(Y - 3) = PrecipTable(Y, 0)
            Next Y
            'X Large
            For Y = 21 To 22
                Precip(Y - 4, X) = Val(PrecipTable(Y, X))
                ActiveStorm(Y - 4) = PrecipTable(Y, 0)
            Next Y
            'Small
            For Y = 24 To 25
                Precip(Y - 5, X) = Val(PrecipTable(Y, X))
                ActiveStorm(Y - 5) = PrecipTable(Y, 0)
            Next Y

            For Y = 21 To NoStorms
                Precip(Y, X) = Val(PrecipTable(Y + 6, X))
                ActiveStorm(Y) = PrecipTable(Y + 6, 0)
            Next Y
        Next X

        ' The storm arrays have already been overwritten from the grid at this point, even if the
        ' warning below is shown.
        Dim Found As Boolean = False
        Dim FoundCount As Integer = 0

        For Y = 1 To NoStorms
            Found = ActiveStorm(Y)
            If Found Then Exit For

        Next Y

        ' With no active storm, nothing is rebuilt and the file is not marked as needing a save.
        If Found = False Then
            MessageBox.Show("Please activate a Design Storm", "No storms selected")


        Else


            ' Only the first active storm is kept and later ones are switched off. FoundCount
            ' still counts all of them. For example, with storms 3 and 8 checked, storm 3 stays
            ' active and the message reads "2 Storms were activated".
            For Y = 1 To NoStorms
                If ActiveStorm(Y) = True Then
                    FoundCount = FoundCount + 1
                    If FoundCount > 1 Then ActiveStorm(Y) = False
                End If
            Next Y

            If FoundCount > 1 Then
                MessageBox.Show("You may activate only one Design Storm at a time", Format(FoundCount, "#0") + " Storms were activated")
                FoundCount = 0
            End If

            RebuildStorms()
            SetUpPrecipTable()
            SetupYearRadButs()
            INeedSaved.PrecipFile = True
        End If
    End Sub

    Private Sub BtnPrecipClear_Click(sender As Object, e As RoutedEventArgs) Handles BtnPrecipClear.Click

        Msg = "Clear this table?"
        Beep()
        Dim MsgStyle = MsgBoxStyle.YesNo + MsgBoxStyle.Question
        Dim Result = MsgBox(Msg, MsgStyle, "Clear Precipitation Table")

        If Result = MsgBoxResult.Yes Then
            ' Uses the same row map as Apply. Only the grid is cleared; the storm arrays keep
            ' their values until Apply is pressed.
            For X = 1 To Idf
                PrecipTable(0, X) = False
                'small
                For Y = 2 To 7
                    PrecipTable(Y, X) = ""
                    PrecipTable(Y, 0) = False
                Next Y
                'medium
                For Y = 9 To 14
                    PrecipTable(Y, X) = ""
                    PrecipTable(Y, 0) = False
                Next Y

                'large
                For Y = 16 To 19
                    PrecipTable(Y, X) = ""
                    PrecipTable(Y, 0) = False
                Next Y

                'XLarge
                For Y = 21 To 22
                    PrecipTable(Y, X) = ""
                    PrecipTable(Y, 0) = False
                Next Y

                'Small
                For Y = 24 To 25
                    PrecipTable(Y, X) = ""
                    PrecipTable(Y, 0) = False
                Next

                For Y = 21 To NoStorms
                    PrecipTable(Y + 6, X) = ""
                    PrecipTable(Y + 6, 0) = False
                Next
            Next
        End If
    End Sub

#End Region

    Private Sub PrecipTable_BeginningEdit(sender As Object, e As CellEditEventArgs) Handles PrecipTable.BeginningEdit
        Dim ctrl As Control = TryCast(PrecipTable(e.Row, e.Column), Control)

        If Not IsNothing(ctrl) Then
            e.Cancel = True
        End If
        ' Cells holding a control or a Boolean never enter edit mode; only text and number cells
        ' can be edited.
        If TypeOf PrecipTable(e.Row, e.Column) Is Boolean Then
            e.Cancel = True
        End If
    End Sub

End Class
