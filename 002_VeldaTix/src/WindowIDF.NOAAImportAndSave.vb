' Reads an exported precipitation-frequency text or CSV file into the first four rows of
' ExistingIDFTable, one row each for the 5, 15, 30 and 60 minute durations, with columns placed by
' return period. A header pass checks the format and captures the return-period row. A data pass
' then fills the table from the lines that follow, using the same open file number. The other
' handlers pass saving to separate save dialogs and open the pond report window for precipitation.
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
                ' FreeFile supplies an unused file number, which FileOpen, LineInput, EOF and
                ' FileClose then share.
                Y = FreeFile()
                FileOpen(Y, IR, OpenMode.Input)

                'Find the Return Periods given
                Do While Not EOF(Y) = True
                    LineIn = LineInput(Y)
                    If LCase(LineIn).Contains(LCase("Point precipitation frequency estimates")) Then
                        Do Until LineIn.StartsWith("PRECIPITATION FREQUENCY ESTIMATES")
                            LineIn = LineInput(Y)
                            ' Only an exact match of this line rejects a depth export; any other
                            ' wording passes.
                            If LineIn = "Data type: Precipitation depth" Then
                                Msg = "This file is in the wrong format." + Chr(13) + "Please export Data as Intensity."
                                MsgBox(Msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Import Error")
                                FileClose(Y)
                                Exit Sub
                            End If
                        Loop
                        LineIn = LineInput(Y)
                        ' After the first 22 characters are dropped, the rest splits on commas so
                        ' that ASplit(X) holds the return period for column X of every data line.
                        LineIn = LineIn.Remove(0, 22)

                        ASplit = LineIn.Split(",")

                        Exit Do
                    Else
                        ' Without the marker, the first line itself serves as the header; Val
                        ' gives 0 for non-numeric text, so a first field like "abc" is rejected.
                        ASplit = LineIn.Split(",")
                        If Val(ASplit(0)) = 0 Then
                            Msg = "This file is in the wrong format."
                            MsgBox(Msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Import Error")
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
                    ' Duration comes from the first two characters, so "15-min" gives 15 and
                    ' "5-min" gives Val("5-") = 5; any other duration matches no branch and is
                    ' skipped.
                    Duration = Val(Strings.Left(LineIn, 2))
                    If Duration = 5 Then
                        RSplit = LineIn.Split(",")
                        For X = 1 To Idf
                            ' The column is GetReturnPeriodIndex's result minus one, so that index
                            ' is treated as one-based; reaching Idf ends the row early.
                            i = GetReturnPeriodIndex(Val(ASplit(X)))
                            ExistingIDFTable(0, i - 1) = RSplit(X)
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
                        ' The 60 minute row is the last one needed, so reading stops here.
                        Exit Do
                    End If

                Loop

                ' Finish Up
                FileClose(Y)

                Msg = "Import was successful."
                MsgBox(Msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Import")
                ' After a successful import, Apply is the only one of these three buttons left
                ' enabled.
                Btn4Apply.IsEnabled = True
                Btn4Finish.IsEnabled = False
                Btn4Next.IsEnabled = False
                Btn4Apply.Focus()

            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                ' Runs on every way out of the Try, including the early Exit Sub paths.
                FileClose(Y)
            End Try
        End If
    End Sub

#End Region

#Region "Save / Open"

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        SaveIDFDialog()
    End Sub


#End Region

    ' --------------------------------------------------------------------------
    ' Menu Handlers
    ' --------------------------------------------------------------------------

#Region "Menu Handlers"

    Private Sub btnSavePrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnSavePrecip.Click
        ' Saving is handed to SavePrecipDialog.
        SavePrecipDialog()
    End Sub


    Private Sub btnPrecipPrint_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecipPrint.Click

        Dim testreport As New PondReportWindow

        ' ShowDialog blocks until the report closes, so Report.Precipitation is True only while
        ' that window is open.
        Report.Precipitation = True
        testreport.ShowDialog()
        Report.Precipitation = False

    End Sub

#End Region

#Region "Precip Table Final"


#End Region


End Class
