' Runs the precipitation window's grid: SetUpPrecipTable draws it from the shared Precip,
' ActiveStorm and Intensity arrays, and Apply reads edited cells back into those arrays, keeps one
' active storm, rebuilds the storm arrays and redraws. Grid rows 2–7 stand for storms 1–6 and rows
' 9–14 for storms 7–12, with columns 1 to Idf as return periods; Apply, Clear and the import all
' depend on this row offset. The CSV import only fills grid cells, so Apply must follow it before
' the arrays change. Apply sets INeedSavedPrecip and SavePrecipFile clears it.
Option Explicit On
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports C1.WPF

Partial Public Class WindowIDF
    Inherits System.Windows.Window

    ''' <summary>
    ''' Writes the .pcp file as a title line and the GoMetric flag, then for each storm its name,
    ''' duration and active flag, followed by one ActiveP flag and one Precip value for each return
    ''' period from 1 to Idf. OpenPrecipFile must read back the same order.
    ''' </summary>
    Private Sub SavePrecipFile()
        Dim Chan As Integer
        Try

            Chan = FreeFile()
            FileOpen(Chan, PrecipFilePath, OpenMode.Output)
            PrintLine(Chan, "Studio Express Precipitation File")
            PrintLine(Chan, GoMetric)
            For SecondaryIndex = 1 To NoStorms

                PrintLine(Chan, DistName(SecondaryIndex))
                PrintLine(Chan, StmDur(SecondaryIndex))
                PrintLine(Chan, ActiveStorm(SecondaryIndex))
                For SharedIndex = 1 To Idf
                    PrintLine(Chan, ActiveP(SharedIndex))
                    WriteLine(Chan, Precip(SecondaryIndex, SharedIndex))
                Next SharedIndex

            Next SecondaryIndex
            FileClose(Chan)

            ' These steps run only if every write succeeded, because an exception jumps to Catch;
            ' a failed save therefore keeps INeedSavedPrecip set and leaves the stored path
            ' setting unchanged.
            Title = "Precipitation Manager - " & PrecipFilename

            INeedSavedPrecip = False
            My.Settings.PrecipFilePathSetting = PrecipFilePath

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Finally closes the channel on the error path as well as after a normal save.
            FileClose(Chan)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid from the shared arrays. It is called again after Apply and after
    ''' opening a file, so every value shown comes from the arrays and never from earlier cell
    ''' contents.
    ''' </summary>
    Public Sub SetUpPrecipTable()

        Dim Metric As Boolean = True
        Dim StmNum As String
        Dim Value As Single
        Dim Amounts() As Integer

        With PrecipTable.RowHeaders
            .Columns(0).Width = New GridLength(150)
            Dim headerCol As RowCol = .Columns(0)
            headerCol.HorizontalAlignment = Windows.HorizontalAlignment.Right  ' set alignment
        End With

        ' Column 0 is the Active column and columns 1 to Idf hold the return periods, so Idf + 1
        ' columns get the narrow fixed width.
        For SharedIndex = 1 To Idf + 1
            PrecipTable.Columns(SharedIndex - 1).Width = New GridLength(61)
            Dim gridCol As RowCol = PrecipTable.Columns(SharedIndex - 1)
            gridCol.HorizontalAlignment = Windows.HorizontalAlignment.Center  ' set alignment
        Next

        ' Set up column headers and row headers
        With PrecipTable

            With .ColumnHeaders.Rows(0)
                .Height = "30"
                .HorizontalAlignment = Windows.HorizontalAlignment.Center
            End With
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            '   row 1
            .ColumnHeaders(0, 0) = "Active"
            .ColumnHeaders(0, 1) = "1-yr"
            .ColumnHeaders(0, 2) = "2-yr"
            .ColumnHeaders(0, 3) = "3-yr"
            .ColumnHeaders(0, 4) = "5-yr"
            .ColumnHeaders(0, 5) = "10-yr"
            ' The first five return periods are fixed labels, while the last three come from the
            ' IDFIndex6 to IDFIndex8 values.
            .ColumnHeaders(0, 6) = IDFIndex6.ToString & "-yr"
            .ColumnHeaders(0, 7) = IDFIndex7.ToString & "-yr"
            .ColumnHeaders(0, 8) = IDFIndex8.ToString & "-yr"

            .RowHeaders(0, 0) = "Active"

            .RowHeaders(1, 0) = "NRCS Storms"
            .RowHeaders(2, 0) = "Std. 6-hr"
            .RowHeaders(3, 0) = "Type" & " I"
            .RowHeaders(4, 0) = "Type IA"
            .RowHeaders(5, 0) = "Type" & " II"
            .RowHeaders(6, 0) = "Type II FL Mod"
            .RowHeaders(7, 0) = "Type" & " III"

            .RowHeaders(8, 0) = "IDF-Based"
            .RowHeaders(9, 0) = "1-hr"
            .RowHeaders(10, 0) = "2-hr"
            .RowHeaders(11, 0) = "3-hr"
            .RowHeaders(12, 0) = "6-hr"
            .RowHeaders(13, 0) = "12-hr"
            .RowHeaders(14, 0) = "24-hr"
            .FrozenRows = 1

        End With

        ' Metric is always True here, so the second case compares GoMetric with True and the label
        ' follows the unit setting.
        Select Case GoMetric
            Case False
                PrecipLabel.Content = "Note: Enter precipitation values in total inches."
            Case Metric = True
                PrecipLabel.Content = "Note: Enter precipitation values in total millimeters."
        End Select

        PrecipTable.CellFactory = New MyCellFactory

        PrecipTable(1, 0) = "NRCS Dimensionless Storms"
        PrecipTable(8, 0) = "IDF-Based Synthetic Storms"
        ' Rows 1 and 8 are group header rows, not data, and both get the same background colour.
        PrecipTable.Rows(1).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
        PrecipTable.Rows(8).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))

        Dim Z As Integer
        Z = 0
        ' For each active storm, the name of its group header is extended and the row is
        ' highlighted. Storms 1–6 mark row 1 and storms 7–12 mark row 8. Any other storm number
        ' leaves Z as it was, so its text goes onto row 0 (hidden) or onto the last header marked.
        For SharedIndex = 1 To NoStorms
            If ActiveStorm(SharedIndex) Then
                StmNum = DistName(SharedIndex) & " - " & Format(StmDur(SharedIndex), "#0") & "hr"
                Select Case SharedIndex
                    Case 1 To 6
                        Z = 1
                    Case 7 To 12
                        Z = 8
                    Case 13 To 16
                    Case 17 To 18
                    Case 19 To 20
                    Case Is > 20
                End Select
                PrecipTable(Z, 0) = PrecipTable(Z, 0) & " (" & StmNum & " is Active)"
                PrecipTable.Rows(Z).Background = Brushes.LightSkyBlue
            End If
        Next SharedIndex

        Amounts = {1, 2, 3, 6, 12, 24}

        ' Row 0 holds the per-column ActiveP flags; it stays in the grid but is hidden from view.
        PrecipTable.Rows(0).Visible = False

        For SharedIndex = 1 To Idf
            ActiveP(SharedIndex) = True
            PrecipTable(0, SharedIndex) = ActiveP(SharedIndex)
            ' NRCS Storms
            For SecondaryIndex = 2 To 7
                ' Row r shows storm r − 1, so row 2 shows Precip(1, col) and row 7 shows Precip(6,
                ' col). GetFormat chooses the number format from the value itself.
                PrecipTable(SecondaryIndex, SharedIndex) = Format(Precip(SecondaryIndex - 1, SharedIndex), GetFormat(Precip(SecondaryIndex - 1, SharedIndex)))
                PrecipTable(SecondaryIndex, 0) = ActiveStorm(SecondaryIndex - 1)
            Next

            ' Synthetic Storms
            Dim index As Integer = -1
            ' Synthetic rows are computed rather than stored. For row 12, index is 3 and
            ' Amounts(3) = 6, so the cell shows Intensity(col, 360) × 6, which is the value for
            ' 360 minutes times 6 hours.
            For SecondaryIndex = 9 To 14
                index += 1
                ' 1 for 1-hr, etc.
                Value = Intensity(SharedIndex, Amounts(index) * 60) * Amounts(index)

                PrecipTable(SecondaryIndex, SharedIndex) = Format(Value, GetFormat(Value))
                ' Rows 9–14 show the active flags of storms 7–12 (row − 2).
                PrecipTable(SecondaryIndex, 0) = ActiveStorm(SecondaryIndex - 2)
            Next

        Next

        ' These make the last column wider than the others so the grid fits without horizontal scrollbar
        With PrecipTable.Columns
            ' A star width makes the last column take up the leftover width.
            .Item(.Count - 1).MinWidth = 1
            .Item(.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        End With
    End Sub
    ''' <summary>
    ''' After the user confirms, this blanks the NRCS depth cells and unticks every storm checkbox.
    ''' The synthetic rows keep their computed values, and nothing reaches the arrays until Apply is
    ''' pressed.
    ''' </summary>
    Private Sub BtnPrecipClear_Click(sender As Object, e As RoutedEventArgs) Handles BtnPrecipClear.Click
        Msg = "Clear this table?"
        Beep()

        Select Case MsgBox(Msg, vbQuestion + vbYesNo, "Clear Precipitation Table")
            Case vbYes

            Case Else
                Exit Sub
        End Select

        For SharedIndex = 1 To Idf
            PrecipTable(0, SharedIndex) = True
            ' NRCS Storms
            For SecondaryIndex = 2 To 7
                PrecipTable(SecondaryIndex, SharedIndex) = ""
                PrecipTable(SecondaryIndex, 0) = False
            Next

            ' Synthetic Storms
            For SecondaryIndex = 9 To 14
                PrecipTable(SecondaryIndex, 0) = False
            Next
        Next

    End Sub


    ''' <summary>
    ''' Copies the grid into the arrays using the same row-to-storm offsets as SetUpPrecipTable. Val
    ''' turns blank or non-numeric cells into 0. The storm flags are written once for each column,
    ''' with the same result each time.
    ''' </summary>
    Private Sub BtnPrecipApply_Click(sender As Object, e As RoutedEventArgs) Handles BtnPrecipApply.Click
        For SharedIndex = 1 To Idf
            ActiveP(SharedIndex) = True

            ' NRCS Storms
            For SecondaryIndex = 2 To 7
                Precip(SecondaryIndex - 1, SharedIndex) = Val(PrecipTable(SecondaryIndex, SharedIndex))
                ActiveStorm(SecondaryIndex - 1) = PrecipTable(SecondaryIndex, 0)
            Next

            ' Synthetic Storms
            For SecondaryIndex = 9 To 14
                ActiveStorm(SecondaryIndex - 2) = CBool(PrecipTable(SecondaryIndex, 0))
            Next
        Next

        Dim Storm As Boolean = False
        Dim Selected As Integer = 0

        ' Leaves the loop at the first active storm, so Storm stays False only when no storm from
        ' 1 to NoStorms is ticked.
        For SecondaryIndex = 1 To NoStorms
            Storm = ActiveStorm(SecondaryIndex)
            If Storm Then
                Exit For
            End If
        Next

        If Not Storm Then
            MessageBox.Show("Please activate a Design Storm", "No storms selected")
            Exit Sub
        End If

        ' Make sure only one storm is active
        For SecondaryIndex = 1 To NoStorms
            If ActiveStorm(SecondaryIndex) Then
                Selected += 1
                If Selected > 1 Then
                    ActiveStorm(SecondaryIndex) = False
                End If
            End If
        Next

        If Selected > 1 Then
            MessageBox.Show("You may activate only one Design Storm at a time", Format(Selected, "#0") & " Storms were activated")
            Selected = 0
        End If

        ' StormIndex becomes the storm that is still active, which is always the lowest-numbered
        ' one that was ticked.
        For SecondaryIndex = 1 To NoStorms
            If ActiveStorm(SecondaryIndex) Then
                StormIndex = SecondaryIndex
                Exit For
            End If
        Next

        ' The order matters: the storm arrays are rebuilt from the new data before the grid is
        ' redrawn from them.
        RebuildStorms()
        SetUpPrecipTable()
        INeedSavedPrecip = True
        MessageBox.Show("Precip & Storm data has been applied.", "Thank You!", MessageBoxButton.OK)

        ' Sets HyCurrentCalc to False for every entry from 1 to Max after the precipitation data
        ' changes.
        For SharedIndex = 1 To Max
            HyCurrentCalc(SharedIndex) = False
        Next

    End Sub

    ''' <summary>
    ''' BuildStormArrays may change StormIndex, so the value from before the call is saved and put
    ''' back, which keeps the user's selected storm.
    ''' </summary>
    Public Sub RebuildStorms()
        Dim SaveStormIndex As Integer = StormIndex
        BuildStormArrays()
        StormIndex = SaveStormIndex
    End Sub

    ''' <summary>
    ''' Cancels text editing for cells that hold a control or a Boolean, so checkbox cells are not
    ''' opened as text.
    ''' </summary>
    Private Sub PrecipTable_BeginningEdit(sender As Object, e As CellEditEventArgs) Handles PrecipTable.BeginningEdit
        Dim editingControl = TryCast(PrecipTable(e.Row, e.Column), Control)
        If Not IsNothing(editingControl) Then
            e.Cancel = True
        End If
        If TypeOf PrecipTable(e.Row, e.Column) Is Boolean Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Maps the clicked grid row to a storm number by subtracting the number of header rows above
    ''' it. Row 2 maps to storm 1 and row 9 maps to storm 7.
    ''' </summary>
    Private Sub PrecipTable_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles PrecipTable.MouseUp
        Dim Index As Integer = PrecipTable.Selection.Row
        Select Case Index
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

    Private Sub btnSavePrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnSavePrecip.Click
        SavePrecipDialog()
    End Sub

    Private Sub btnOpenPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnOpenPrecip.Click
        Dim dlg As New Microsoft.Win32.OpenFileDialog() ' Show OpenFileDialog
        dlg.DefaultExt = ".pcp"
        dlg.Filter = "Precipitation file (.pcp)|*.pcp"

        Dim result As Boolean? = dlg.ShowDialog()
        If result = True Then

            ' OpenPrecipFile gets the chosen path directly; the stored file name and path are
            ' updated only after it returns.
            OpenPrecipFile(dlg.FileName)
            PrecipFilename = System.IO.Path.GetFileName(dlg.FileName)
            PrecipFilePath = dlg.FileName

            My.Settings.PrecipFilePathSetting = PrecipFilePath

            RebuildStorms()
            SetUpPrecipTable()
            Title = "Precipitation Manager - " & PrecipFilename

        End If
    End Sub

    Private Sub btnNOAAPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnNOAAPrecip.Click
        Dim NoaaSite As String = "https://hdsc.nws.noaa.gov/hdsc/pfds/index.html"
        System.Diagnostics.Process.Start(NoaaSite)
    End Sub

    Private Sub btnPrecipPrint_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecipPrint.Click
        Dim Print As New ReportViewerWindow()
        ' The flag stays set only while the modal report window is open, and it is cleared once
        ' that window closes.
        Report.Precipitation = True
        Print.ShowDialog()
        Report.Precipitation = False

    End Sub

    Private Sub btnHelpPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnHelpPrecip.Click
        MainMod.GetHelp()

    End Sub
    ''' <summary>
    ''' Imports one row of a precipitation frequency CSV into the grid cells. The arrays are left
    ''' unchanged until Apply is pressed.
    ''' </summary>
    Private Sub btnPrecipImport_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecipImport.Click
        Dim dlg As New Microsoft.Win32.OpenFileDialog() ' Show OpenFileDialog
        dlg.DefaultExt = "csv"
        dlg.Filter = "Comma separated files (.csv)|*.csv|Text documents (.txt)|*.txt"

        Dim result As Boolean? = dlg.ShowDialog()
        If result = True Then
            Dim Y As Integer
            Dim Chan As Integer

            Try
                Dim file As String = dlg.FileName
                ' Read the header lines and examine their format before importing

                Chan = FreeFile()
                FileOpen(Chan, file, OpenMode.Input)
                ' Read a CSV (Comma Separated Values) header file.

                Dim Str As String
                ' Token starts with one empty element so that it holds an array even before any
                ' header line is read.
                Dim Token() As String = {""}
                Dim STemp() As String
                Dim Pstr As String

                While Not EOF(Chan)
                    Str = LineInput(Chan)
                    ' A file with this phrase is scanned down to the estimates heading, and a file
                    ' holding intensity data is rejected. The line after the heading, minus its
                    ' first 22 characters, is split into Token, and its entries from index 1 are
                    ' read as return periods.
                    If LCase(Str).Contains(LCase("Point precipitation frequency estimates")) Then
                        While Not Str.StartsWith("PRECIPITATION FREQUENCY ESTIMATES")
                            Str = LineInput(Chan)
                            If Str = "Data type: Precipitation intensity" Then
                                Msg = "This file is in the wrong format." & CR &
                                "Please re-export NOAA Data type as Precipitation depth and try again."
                                MsgBox(Msg, vbOKOnly + vbExclamation, "Import Error")
                                FileClose(Chan)
                                Exit Sub
                            End If
                        End While

                        Str = LineInput(Chan)
                        Str = Str.Remove(0, 22)
                        Token = Str.Split(",")
                        GoTo DoneWithHeader
                    End If
                    ' A file without that phrase must begin with a line whose first field parses
                    ' as a nonzero number. That line then supplies Token.
                    Token = Str.Split(",")
                    If Val(Token(0)) = 0 Then
                        Msg = "This file is in the wrong format."
                        MsgBox(Msg, vbOKOnly + vbExclamation, "Import Error")
                        FileClose(Chan)
                        Exit Sub
                    End If
                    Exit While
                End While

DoneWithHeader:
                While Not EOF(Chan)
                    Pstr = LineInput(Chan)
                    ' Branches are selected by the numeric value of the first two characters.
                    ' Visual Basic cases do not fall through, so only a line starting with 24
                    ' fills cells, and the loop ends after the first such line.
                    Select Case Val(Strings.Left(Pstr, 2))
                        Case 60

                        Case 2
                        Case 6
                        Case 12
                        Case 18
                        Case 24
                            STemp = Pstr.Split(",")

                            For SharedIndex = 1 To Idf

                                ' Each header entry is turned into a grid column Y by
                                ' GetReturnPeriodIndex. The loop stops once column Idf has been
                                ' filled.
                                Y = GetReturnPeriodIndex(Val(Token(SharedIndex)))


                                ' The same field from the data line, STemp(SharedIndex), is
                                ' written into each of rows 3 to 7 of column Y.
                                For SecondaryIndex = 3 To 7 ' durations 2hr to 24hr
                                    PrecipTable(SecondaryIndex, Y) = STemp(SharedIndex)
                                Next
                                If Y = Idf Then
                                    Exit For
                                End If
                            Next

                            Exit While
                    End Select

                End While
                FileClose(Chan)
                Dim grp As GroupRow
                ' Expands any grouped rows so the imported cells can be seen.
                For Each grp In PrecipTable.Rows.OfType(Of GroupRow)()
                    grp.IsCollapsed = False
                Next
                Msg = "Import was successful." & CR & CR &
                    "Please Activate a Design Storm and then click [Apply] to accept."
                MessageBox.Show(Msg, "Import", MessageBoxButton.OK)
                BtnPrecipApply.Focus()


            Catch ex As Exception
                MsgBox(ex.Message)
            Finally
                FileClose(Chan)
            End Try


        End If

    End Sub

    ''' <summary>
    ''' Opens a rainfall maps web page with the system's default handler for the address.
    ''' </summary>
    Private Sub btnRainMaps_Click(sender As Object, e As RoutedEventArgs) Handles btnRainMaps.Click
        Dim RainSite As String = "https://www.vendor.example/rainfall/"
        System.Diagnostics.Process.Start(RainSite)
    End Sub

End Class
