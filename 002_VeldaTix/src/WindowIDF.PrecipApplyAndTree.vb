Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid
Imports System.Linq


Partial Public Class WindowIDF
    Inherits System.Windows.Window


    ' the expanded view creates problems with name flashes; work-around for tvi item mistakes...

    Private Sub BtnPrecipApply_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnPrecipApply.Click
        ' fill the ActivePrecipTable with data

        For X = 1 To Idf
            ' Each storm index is fixed to one grid row. The header rows 1, 8, 15, 20, 23, 26, 37,
            ' 45, 53, 61, 69, 71, 92 and 100 are skipped, so indices run unbroken from 1 to 88;
            ' for example, grid row 38 becomes index 31 and row 101 becomes index 87. Moving or
            ' adding a grid row means changing the offsets here, in the Clear handler and in the
            ' header colouring.
            ActiveP(X) = PrecipTable.Item(0, X)
            ' the all-important Time column, it's junk so do nothing
            For Y = 2 To 7
                ' populate the first TAB 
                Precip(Y - 1, X) = Val(PrecipTable.Item(Y, X))
                ActiveStorm(Y - 1) = PrecipTable.Item(Y, 0)
            Next
            ' Rows 9 to 14 set only the active flags for indices 7 to 12; no depths are read for
            ' them.
            For Y = 9 To 14
                ' skip one line and populate the second TAB
                ActiveStorm(Y - 2) = PrecipTable.Item(Y, 0)
            Next
            For Y = 16 To 19
                ' skip one line and populate the third TAB
                Precip(Y - 3, X) = Val(PrecipTable.Item(Y, X))
                ActiveStorm(Y - 3) = PrecipTable.Item(Y, 0)
            Next
            For Y = 21 To 22
                ' skip two lines and populate the fourth TAB
                Precip(Y - 4, X) = Val(PrecipTable.Item(Y, X))
                ActiveStorm(Y - 4) = PrecipTable.Item(Y, 0)
            Next
            For Y = 24 To 25
                ' skip one line and populate the fifth TAB
                Precip(Y - 5, X) = Val(PrecipTable.Item(Y, X))
                ActiveStorm(Y - 5) = PrecipTable.Item(Y, 0)
            Next
            ' Grid rows 27 to 36 feed storm indices 21 to 30 (row 27 becomes index 21). These are
            ' the only indices TreeView_MouseDoubleClick lets the user rename.
            For Y = 21 To 30
                ' 6 hour: skip four lines and populate the sixth TAB
                ' these data (21..30) are 31..40 on the worksheet
                Precip(Y, X) = Val(PrecipTable.Item(Y + 6, X))
                ActiveStorm(Y) = PrecipTable.Item(Y + 6, 0)
            Next

            For Y = 38 To 44
                ' 24 hour: skip eight lines and populate the seventh TAB
                Precip(Y - 7, X) = Val(PrecipTable.Item(Y, X))
                ActiveStorm(Y - 7) = PrecipTable.Item(Y, 0)
            Next
            For Y = 46 To 52
                ' 4 day: skip one line and populate the 8th TAB
                Precip(Y - 8, X) = Val(PrecipTable.Item(Y, X))
                ActiveStorm(Y - 8) = PrecipTable.Item(Y, 0)
            Next
            For Y = 54 To 60
                ' 10 day: skip one line and populate the 9th TAB
                Precip(Y - 9, X) = Val(PrecipTable.Item(Y, X))
                ActiveStorm(Y - 9) = PrecipTable.Item(Y, 0)
            Next
            For Y = 62 To 68
                ' 30 day: skip one line and populate the 10th TAB
                Precip(Y - 10, X) = Val(PrecipTable.Item(Y, X))
                ActiveStorm(Y - 10) = PrecipTable.Item(Y, 0)
            Next
            Precip(59, X) = Val(PrecipTable.Item(70, X))
            ActiveStorm(59) = PrecipTable.Item(70, 0)
            For Y = 72 To 91
                ' 1 year: skip one line and populate the 11th TAB
                Precip(Y - 12, X) = Val(PrecipTable.Item(Y, X))
                ActiveStorm(Y - 12) = PrecipTable.Item(Y, 0)
            Next
            ' Rows 98 and 99 are indices 85 and 86. If either is checked while Dur is 1, its check
            ' is cleared and Exit For leaves the rest of this block unread for the current column,
            ' so those indices keep their earlier values for that column.
            For Y = 93 To 99
                ' CFA-NJ: skip one line and populate the 12th TAB
                If (Y >= 98) And PrecipTable.Item(Y, 0) = True And Dur = 1 Then
                    ' vb is often too helpful in anticipating what the user might regret doing;
                    ' force the user to pay a price for silly activities:
                    Msg = "The selected design storm requires a minimum Time Interval of 2-minutes."
                    Msg = Msg & vbCr & vbCr & "You may change the Time Interval in Settings."
                    MessageBox.Show(Msg, "Time Interval Too Short for This Design Storm", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    PrecipTable.Item(Y, 0) = False
                    Exit For
                Else
                    Precip(Y - 13, X) = Val(PrecipTable.Item(Y, X))
                    ActiveStorm(Y - 13) = PrecipTable.Item(Y, 0)
                End If
            Next
            For Y = 101 To 102
                ' custom: skip one line and populate the 12th TAB
                Precip(Y - 14, X) = Val(PrecipTable.Item(Y, X))
                ActiveStorm(Y - 14) = PrecipTable.Item(Y, 0)
            Next
        Next

        ' if no storms are activated, complain
        Dim ShowMsg As Boolean = False
        Dim StormCounter As Integer = 0
        For Y = 1 To NoStorms
            ShowMsg = ActiveStorm(Y)
            If ShowMsg = True Then Exit For
        Next Y
        ' Precip, ActiveP and ActiveStorm are already overwritten by this point. Leaving here
        ' keeps the new values but skips the rebuild and does not mark the file for saving.
        If ShowMsg = False Then
            MessageBox.Show("Please activate a Design Storm", "No Design Storm Selected")
            Exit Sub
        End If

        ' if more than one storm is activated, complain
        For Y = 1 To NoStorms
            If ActiveStorm(Y) = True Then
                StormCounter += 1
                If StormCounter > 1 Then
                    ActiveStorm(Y) = False
                End If
            End If
        Next Y
        If StormCounter > 1 Then
            MessageBox.Show("You may activate only one Design Storm at a time", _
                            Format(StormCounter, "#0") & " Storms were activated")
            StormCounter = 0
        End If

        ' These run only once exactly one storm is active.
        RebuildStorms()
        SetUpPrecipTable()
        SetupYearRadButs()      'EXPERIMENTAL
        INeedSaved.PrecipFile = True

        ' finally, collapse all of the groups
        For Each collapsedRow As GroupRow In PrecipTable.Rows.OfType(Of GroupRow)()
            collapsedRow.IsCollapsed = True
        Next collapsedRow
        PrecipTable.Select(1, -1)
        MessageBox.Show("Precip & Storm data has been applied.", "THANK YOU!", MessageBoxButton.OK)
    End Sub

    Private Sub BtnPrecipClear_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnPrecipClear.Click

        Msg = "Clear this table?"
        Beep()
        Dim response As Integer = MsgBox(Msg, vbQuestion + vbYesNo, "Clear Precipitation Table")
        If response = vbYes Then

            ' Clearing resets only the grid. Precip, ActiveP and ActiveStorm keep their applied
            ' values until Apply is pressed again. Rows 9 to 14 have no depth cells, so only their
            ' checks are cleared.
            For X = 1 To Idf
                ' fill the ActivePrecipTable with data
                PrecipTable.Item(0, X) = False
                ' the all-important Time column, it's junk so do nothing
                For Y = 2 To 7
                    ' populate the first Sheet
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
                For Y = 9 To 14
                    ' skip one line and populate the second TAB
                    PrecipTable.Item(Y, 0) = False
                Next


                For Y = 16 To 19
                    ' skip one line and populate the third TAB
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
                For Y = 21 To 22
                    ' skip two lines and populate the fourth TAB
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
                For Y = 24 To 25
                    ' skip one line and populate the fifth TAB
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
                For Y = 21 To 30
                    ' 6 hour: skip four lines and populate the sixth TAB
                    ' these data (21..30) are 31..40 on the worksheet
                    PrecipTable.Item(Y + 6, X) = ""
                    PrecipTable.Item(Y + 6, 0) = False
                Next
                For Y = 38 To 44
                    ' 24 hour: skip eight lines and populate the seventh TAB
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
                For Y = 46 To 52
                    ' 4 day: skip one line and populate the 8th TAB
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
                For Y = 54 To 60
                    ' 10 day: skip one line and populate the 9th TAB
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
                For Y = 62 To 68
                    ' 30 day: skip one line and populate the 10th TAB
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
                PrecipTable.Item(70, X) = ""
                PrecipTable.Item(70, 0) = False
                For Y = 72 To 91
                    ' 1 year: skip one line and populate the 11th TAB
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
                For Y = 93 To 99
                    ' CFA-NJ: skip one line and populate the 12th TAB
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
                For Y = 101 To 102
                    ' custom: skip one line and populate the 13th TAB
                    PrecipTable.Item(Y, X) = ""
                    PrecipTable.Item(Y, 0) = False
                Next
            Next

            ' finally, uncollapse all of the groups
            For Each expandedRow As GroupRow In PrecipTable.Rows.OfType(Of GroupRow)()
                expandedRow.IsCollapsed = False
            Next expandedRow

            ' Set the row names background to yellow (as distinguished from white data entry cells)
            PrecipTable.Rows(1).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(8).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(15).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(20).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(23).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(26).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(37).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(45).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(53).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(61).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(69).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(71).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(92).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))
            PrecipTable.Rows(100).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFBE79C"))


        End If

    End Sub

    Private Sub PrecipTable_BeginningEdit(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellEditEventArgs) Handles PrecipTable.BeginningEdit

        '' Capture Cell Entry
        Dim arg As C1.WPF.FlexGrid.CellRangeEventArgs = e

        '' Cancel Editing of this Cell
        Dim C As Control = TryCast(PrecipTable(arg.Row, arg.Column), Control)

        ' Cells holding a control or a Boolean, such as the check column, never open a text
        ' editor.
        If Not IsNothing(C) Then
            e.Cancel = True
        End If

        If TypeOf PrecipTable(e.Row, e.Column) Is Boolean Then
            e.Cancel = True
        End If

    End Sub


    Private Sub TreeView_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles TreeView.MouseDoubleClick
        ' this Sub provides renaming of the User-Defined Storms

        If TreeView.SelectedItem Is Nothing Then Exit Sub
        Try
            selectedTVI = DirectCast(TreeView.SelectedItem, TreeViewItem)
            Dim strStormName As String = Convert.ToString(selectedTVI.Name)
            ' Val of the last two characters of the item Name gives the storm index, so names must
            ' end in two digits: "Storm07" gives 7, while "Storm7" gives 0. Only indices 21 to 30
            ' can be renamed.
            StormIndex = Val(Right(strStormName, 2))
            If StormIndex >= 21 And StormIndex <= 30 Then
                selectedTVI = DirectCast(TreeView.SelectedItem, TreeViewItem)
                '  - First, set selectable as TexBox
                textbox.Focusable = True
                ' - Then, set focus as TexBox and display the text in treeViewItem
                textbox.Focus()
                ' Header is an Object. When it is already the textbox, converting it to text
                ' fails, and the Catch puts back the stored name from DistName.
                textbox.Text = selectedTVI.Header
                '  - Change tree view item to Textbox
                selectedTVI.Header = textbox
            End If
        Catch
            textbox.Text = DistName(StormIndex)
            selectedTVI.Header = textbox.Text
        End Try

    End Sub

    Private Sub textbox_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles textbox.LostFocus
        ' this Sub checks for valid User_Defined Storm names

        If textbox.Text = "" Then
            ' Only an empty string is rejected; a name made of spaces is accepted. StormIndex must
            ' still point at the storm being renamed when focus leaves, because the name is
            ' written back by that index.
            MsgBox("Name cannot be blank")
            textbox.Text = DistName(StormIndex)
            selectedTVI.Header = textbox.Text
        Else
            selectedTVI.Header = textbox.Text
            DistName(StormIndex) = textbox.Text
        End If
    End Sub

    Private Sub TreeView_SelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TreeView.SelectedItemChanged
        ' this routine makes the selected item in the Storm List active; results in a selected Storm being shown in the Storm TreeView

        If WaitAMinute = True Then Exit Sub

        ' if the user clicks on a Storm TreeViewItem, show the precip associated with that Storm
        selectedTVI = DirectCast(TreeView.SelectedItem, TreeViewItem)
        ' While WaitAMinute is True, selection changes are ignored. An item name without two
        ' trailing digits gives StormIndex 0, which still refreshes the table but is not plotted.
        Dim strStormName As String = Convert.ToString(selectedTVI.Name)
        StormIndex = Val(Right(strStormName, 2))

        SetupStormTable()

        If StormIndex > 0 Then
            PlotStorm()
        End If

    End Sub

    Private Sub Year000_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year000.Click
        ' this radiobutton sub is Table-view-specific and is linked to SetupYearRadButs
        FIndex = 0
        SetupStormTable()
        PlotStorm()
    End Sub

    Private Sub Year001_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year001.Click
        ' this radiobutton sub is Table-view-specific and is linked to SetupYearRadButs
        FIndex = 1
        SetupStormTable()
        PlotStorm()
    End Sub

    Private Sub Year002_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year002.Click
        ' this radiobutton sub is Table-view-specific and is linked to SetupYearRadButs
        FIndex = 2
        SetupStormTable()
        PlotStorm()
    End Sub

    Private Sub Year003_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year003.Click
        ' this radiobutton sub is Table-view-specific and is linked to SetupYearRadButs
        FIndex = 3
        SetupStormTable()
        PlotStorm()
    End Sub


    Private Sub Year010_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year010.Click
        ' this radiobutton sub is Table-view-specific and is linked to SetupYearRadButs
        FIndex = 5
        SetupStormTable()
        PlotStorm()
    End Sub

    Private Sub Year025_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year025.Click
        ' this radiobutton sub is Table-view-specific and is linked to SetupYearRadButs
        FIndex = 6
        SetupStormTable()
        PlotStorm()
    End Sub

    Private Sub Year050_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year050.Click
        ' this radiobutton sub is Table-view-specific and is linked to SetupYearRadButs
        FIndex = 7
        SetupStormTable()
        PlotStorm()
    End Sub

    Private Sub Year100_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year100.Click
        ' this radiobutton sub is Table-view-specific and is linked to SetupYearRadButs 
        FIndex = 8
        SetupStormTable()
        PlotStorm()
    End Sub


End Class
