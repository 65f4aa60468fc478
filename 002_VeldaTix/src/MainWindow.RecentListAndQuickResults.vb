Imports System.ComponentModel 'supports licensing manager + other components
Imports System.IO ' For File reading
Imports Microsoft.Win32 'For File open/save dialogs
Imports System.Xml ' for reading xml files
Imports System.Windows.Markup 'For XAML settings output
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Effects
Imports System.Deployment.Application 'import ClickOnce references for updating HS via AutoUpdate
Imports System.Collections
Imports System.Collections.ObjectModel 'Supports Collections based stuff VIP
Imports System.Windows.Data 'Binding
Imports C1.WPF.FlexGrid 'FlexGrid - VIP
Imports System.Windows.Threading 'for dispatching on Idle after auto-open image..
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class MainWindow
    Inherits System.Windows.Window


#Region "Recent Files"

    ''' <summary>
    ''' Removes the clicked entry from the five recent-project slots and moves every later entry up
    ''' one place, so slot 4 always ends up empty. For example, clicking index 1 with A,B,C,D,E
    ''' leaves A,C,D,E,"".
    ''' </summary>
    Private Sub MenuRecentProjList_Click(sender As Object, e As RoutedEventArgs) Handles MenuRecentProjList.Click
        'shift everything down in the project history
        Dim I As Integer = RecentProjList.SelectedIndex
        ' The index is read before the selection is cleared. Reversing the two lines would make
        ' every click read -1, which matches no case and changes nothing.
        RecentProjList.SelectedIndex = -1

        ' Each slot is copied from the next one in ascending order, so every source is read before
        ' it is overwritten. Copying in reverse order would spread MrfFilePath4 into every slot.
        Select Case I
            Case 0
                'clicked #1 in project history -> above perform downshift of folder hist
                My.Settings.MrfFilePath0 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = "" 'last one is gone
                'update listbox names
                RecentProjList.Items.Item(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items.Item(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items.Item(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items.Item(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items.Item(0) = Path.GetFileName(My.Settings.MrfFilePath0.ToString)
            Case 1
                'clicked #2
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = "" 'last one is gone
                'update listbox names
                RecentProjList.Items.Item(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items.Item(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items.Item(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items.Item(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
            Case 2
                'clicked #3
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = "" 'last one is gone
                'update listbox names
                RecentProjList.Items.Item(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items.Item(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items.Item(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
            Case 3
                'clicked #4
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = "" 'last one is gone
                'update listbox names
                RecentProjList.Items.Item(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items.Item(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
            Case 4
                'clicked #5
                My.Settings.MrfFilePath4 = "" 'last one is gone
                'update listbox names
                RecentProjList.Items.Item(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
        End Select

        'end subroutine
    End Sub


#End Region

#Region "Background Image"
    Public Sub OpenBGImageDialog()
        'Setup dialog to ask user for background image
        Dim imgdialog As New OpenFileDialog()
        imgdialog.DefaultExt = ".jpg"
        imgdialog.Filter = "PNG (.png)|*.png|JPEG (.jpg)|*.jpg|Bitmap (.bmp)|*.bmp"
        ' ShowDialog returns a nullable Boolean. Only an explicit True goes on, so cancelling or
        ' closing the dialog leaves the current background and state untouched.
        Dim result? As Boolean = imgdialog.ShowDialog()

        If result = True Then
            'proceed to set form background from returned filename
            Dim imgbgcanvas As New ImageBrush
            imgbgcanvas.ImageSource = New BitmapImage(New Uri(imgdialog.FileName, UriKind.Absolute))
            ' Uniform keeps the image's aspect ratio inside the canvas.
            imgbgcanvas.Stretch = Stretch.Uniform
            Canvas1.Background = imgbgcanvas

            'update the HS associated global variables
            BGImageFilename = System.IO.Path.GetFileName(imgdialog.FileName)
            BGImageFilePath = imgdialog.FileName
            BGImageOn = True
            StatusBarBGImageName.Text = BGImageFilename
        End If
    End Sub

    Private Sub MenuBackIn_Click(sender As Object, e As RoutedEventArgs) Handles MenuBackIn.Click
        OpenBGImageDialog()

    End Sub

    Private Sub MenuBackClear_Click(sender As Object, e As RoutedEventArgs) Handles MenuBackClear.Click

        ' With no image set, nothing changes, and the canvas keeps whatever background it has.
        If BGImageOn Then
            BGImageOn = False
            BGImageFilename = Nothing
            BGImageFilePath = Nothing

            StatusBarBGImageName.Text = ""
            Canvas1.Background = New SolidColorBrush(Colors.White)
        End If
    End Sub

#End Region

#Region "RIBBON: Manual Input"

    Private Sub ButBGImage_Click(sender As Object, e As RoutedEventArgs) Handles ButBGImage.Click
        ButBGImage.ContextMenu.IsEnabled = True
        ButBGImage.ContextMenu.IsOpen = True
    End Sub

    Private Sub MenuManualPasteHyd_Click(sender As Object, e As RoutedEventArgs) Handles MenuManualPasteHyd.Click
        ' The paste is applied first, and then column 1 of every row is reformatted. Val turns
        ' non-numeric text into 0, so such cells end up as a formatted zero.
        manualTable.Paste()
        Dim C As Integer = manualTable.Rows.Count - 1
        For X = 0 To C
            manualTable(X, 1) = Format(Val(manualTable(X, 1)), UnitFormat)
        Next
    End Sub


    Private Sub GridTable_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles GridTable.SelectionChanged
        TurnOffSelectorRect()
        ' Grid row r maps to hydrograph r+1, and HydSelections is indexed from 1.
        Y = 0
        'record hyd if only one is selected
        If GridTable.Selection.TopRow = GridTable.Selection.BottomRow Then
            'record hydrograph if range selection is on 1 item
            HydSelections(1) = GridTable.Selection.BottomRow + 1
        Else
            'Find out if any of the range has types, if so, record those in selection array
            Dim H1 As Integer = GridTable.Selection.TopRow
            Dim H2 As Integer = GridTable.Selection.BottomRow
            For X = H1 To H2
                ' Y counts every row in the range, typed or not, so a hydrograph's slot follows
                ' its position in the selection. Rows beyond MaxSelections are not recorded. For
                ' example, selecting rows 2 to 4 offers hydrographs 3, 4 and 5 to slots 1 to 3,
                ' and each is kept only if it has a type.
                Y = Y + 1
                If Y <= MaxSelections And HydType(X + 1) <> "" Then
                    HydSelections(Y) = X + 1
                End If
            Next
        End If
        'Set H to the highest selected
        HNo = GridTable.Selection.BottomRow + 1

        'decide which tab to switch to
        ChooseInputTab()

    End Sub

#End Region

#Region "CHART: Number Button"
    Private Sub C1ChartNumericBut_Click(sender As Object, e As RoutedEventArgs) Handles C1ChartNumericBut.Click
        ' A row span of 1 gives the chart and the grid one row each, and a span of 2 lets the
        ' chart fill both rows. PlotHyd runs after the layout change so the redraw uses the new
        ' size.
        ChartGridOn = C1ChartNumericBut.IsChecked.Value
        If ChartGridOn Then
            'turn on numeric grid and set Chart row size to 1 (half the window)
            Grid.SetRowSpan(ChartBorder, 1) 'make chart take up 1/2 of window
            Grid.SetRowSpan(ChartGridBorder, 1) 'make grid take up 1/2 of window
            Grid.SetRowSpan(HydroChart, 1) 'make chart take up 1/2 of window
            ChartGridBorder.Visibility = Visibility.Visible 'make grid visible
        Else
            'turn off numeric grid and set Chart row size to 2 (full window)
            Grid.SetRowSpan(ChartBorder, 2) 'make chart take up full window
            Grid.SetRowSpan(ChartGridBorder, 2) 'make grid take up full window
            Grid.SetRowSpan(HydroChart, 2) 'make chart take up full window
            ChartGridBorder.Visibility = Visibility.Collapsed 'hide grid
        End If
        'redraw the chart and grid
        PlotHyd()
    End Sub
#End Region

#Region "Open from File Association / MRT file"
    Sub OpenFromFileAssoc()
        'check if the program is opening from file association
        If System.AppDomain.CurrentDomain.SetupInformation.ActivationArguments IsNot Nothing Then
            ' Any failure while reading or parsing the argument is ignored, so startup carries on
            ' without a file path.
            Try
                Dim ActivationData As String = System.AppDomain.CurrentDomain.SetupInformation.ActivationArguments.ActivationData(0)
                Dim MyUri As Uri = New Uri(ActivationData)

                If MyUri.IsFile Then
                    HysFilePath = Path.GetFullPath(MyUri.LocalPath)
                    HysFilename = Path.GetFileName(MyUri.LocalPath)
                End If

                If HysFilename.EndsWith(".hys") Then
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
#End Region

#Region "RIBBON: Licensing>License Manager"
    Private Sub MenuLicenseMgr_Click(sender As Object, e As RoutedEventArgs) Handles MenuLicenseMgr.Click
        'show the license manager
        Dim RegisterBox As New Register
        RegisterBox.ShowDialog()
    End Sub
#End Region

#Region "Quick Results Grid & Functions"
    Sub SetupQuickResultsGrid()
        'clear the grid
        GridQuickResults.Rows.Clear()

        'make row headers (return periods)
        Dim C As Integer = Idf
        ' One row is added for each active return period, with periods 1 to Idf in order. The loop
        ' below must visit them in the same order so that headers land on the right rows.
        For X = 1 To C
            If ActiveP(X) Then
                GridQuickResults.Rows.Add(New Row)
            End If
        Next

        'Add 1st MultiRow header row
        With GridQuickResults
            .ColumnHeaders.Rows(1).Height = "40"
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(1).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(2).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).IsReadOnly = True
            .Columns(1).IsReadOnly = True
            .Columns(2).IsReadOnly = True
            .ColumnHeaders(1, 0) = "Qpk" & vbCr & "(" & UnitQ & ")"
            .ColumnHeaders(1, 1) = "Tpk" & vbCr & "(min)"
            .ColumnHeaders(1, 2) = "Volume" & vbCr & "(" & UnitVol & ")"

            .TopLeftCells(1, 0) = "Ret Pd" & vbCr & "(Yrs)"
            .TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center

            Y = 0
            C = Idf
            ' Y packs the active periods into consecutive 0-based rows. For example, with only
            ' periods 1 and 3 active, they go to rows 0 and 1.
            For X = 1 To C
                If ActiveP(X) Then
                    Y += 1
                    .RowHeaders(Y - 1, 0) = GetReturnPeriod(X)
                    .Rows(Y - 1).Height = "24" 'make as small as possible
                End If
            Next

        End With

        'Scale the columns
        GridQuickResults.AutoSizeColumns(2, GridQuickResults.Columns.Count - 1, 0)
        GridQuickResults.Columns(2).MinWidth = 20
        ' After autosizing, column 2 takes the remaining width as a star column, and MinWidth
        ' stops it from collapsing.
        GridQuickResults.Columns(2).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    ''' <summary>
    ''' Z is the hydrograph whose results are shown. The row order must match SetupQuickResultsGrid,
    ''' which uses the same ActiveP filter and Y counter.
    ''' </summary>
    Sub UpdateQuickResultsGrid(Z As Integer)
        'update Qpk, Tpk, Vol for each Pd with hyd inputted
        With GridQuickResults
            Dim Title As String = "Quick Results"
            If HydType(Z) <> Nothing Then Title = HydType(Z) & " - " & Title
            ' The same text goes into all three columns of header row 0, so they read as a single
            ' title.
            .ColumnHeaders(0, 0) = Title
            .ColumnHeaders(0, 1) = Title
            .ColumnHeaders(0, 2) = Title

            'update time header for Tpk since unit changes with every storm
            TFormat = TimeFormat(StmDur(StormIndex))
            .ColumnHeaders(1, 1) = "Tpk" & vbCr & TFormat

            Y = 0
            Dim C As Integer = Idf
            For X = 1 To C
                If ActiveP(X) Then
                    Y += 1
                    .RowHeaders(Y - 1, 0) = GetReturnPeriod(X)

                    'update Qpk data
                    If Qpk(Z, X) >= 0 And HydType(Z) <> Nothing Then
                        .Item(Y - 1, 0) = Format(Qpk(Z, X), FormatQ(Qpk(Z, X)))
                    Else
                        .Item(Y - 1, 0) = Nothing
                    End If

                    'update Tpk data
                    If Tpk(Z, X) >= 0 And HydType(Z) <> Nothing Then
                        Select Case TFormat
                            Case "(min)"
                                .Item(Y - 1, 1) = Format(Tpk(Z, X), "0")
                            Case "(hrs)"
                                ' Tpk is kept in minutes and divided by 60 for the hours format.
                                ' For example, 90 becomes "1.50".
                                .Item(Y - 1, 1) = Format(Tpk(Z, X) / 60, "0.00")
                        End Select
                    Else
                        .Item(Y - 1, 1) = Nothing
                    End If

                    'update Vol data
                    If Vol(Z, X) >= 0 And HydType(Z) <> Nothing Then
                        .Item(Y - 1, 2) = Format(Vol(Z, X), FormatVol(Vol(Z, X)))
                    Else
                        .Item(Y - 1, 2) = Nothing
                    End If
                End If
            Next

        End With
    End Sub

#End Region

#Region "Input Tab Expander: Collpase and Expand"

    Private Sub Expander1_Collapsed(sender As Object, e As RoutedEventArgs) Handles Expander1.Collapsed
        'tell input tab to take up both rows of grid
        Grid.SetRowSpan(InputTab, 2)
        ' The collapsed height leaves room only for the expander header. Expanded is set back to
        ' 214 below.
        Expander1.Height = 25
    End Sub

    Private Sub Expander1_Expanded(sender As Object, e As RoutedEventArgs) Handles Expander1.Expanded
        'tell input tab to take up top row of grid
        Grid.SetRowSpan(InputTab, 1)
        Expander1.Height = 214
    End Sub

#End Region

End Class
