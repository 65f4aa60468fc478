' Handles the main window's pond chart, basin grid, precipitation return periods, design storm
' choice, rainfall file loading and entry of "Malcom" hydrographs. Most handlers only update
' class-level state and then call shared redraw or rebuild routines such as PlotHyd,
' RibbonSetReturnPeriod and RefreshDesStormCombo. StormIndex and the ActiveStorm flags hold the
' chosen design storm. The storm combo keeps item 0 as a placeholder, so a combo index is also a
' storm number. File loaders clear NoSolution before parsing and treat a True value afterwards as
' a failed load. HNo picks the hydrograph slot that the Malcom controls read and write.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' The pond chart is redrawn when a splitter drag ends, and only while ChartButPond is checked.
    ''' </summary>
    Private Sub GridSplit_DragCompleted(sender As Object, e As Primitives.DragCompletedEventArgs) Handles GridSplit.DragCompleted
        If ChartButPond.IsChecked Then PlotHyd()
    End Sub

    ''' <summary>
    ''' Maps a world x in xMin..xMax linearly onto 0..CanvasPlPr.Width. With xMin 0, xMax 10 and
    ''' Width 500, X = 4 gives 200. xMax must differ from xMin or the division fails.
    ''' </summary>
    Public Function XCanvasPlPr(X As Single) As Single
        XCanvasPlPr = (X - xMin) * CanvasPlPr.Width / (xMax - xMin)
    End Function

    ''' <summary>
    ''' Maps a world y onto the canvas with the axis flipped, because canvas y grows downward. With
    ''' yMin 0, yMax 100 and Height 300, Y = 25 gives 300 - 75 = 225.
    ''' </summary>
    Public Function YCanvasPlPr(Y As Single) As Single
        YCanvasPlPr = CanvasPlPr.Height - (Y - yMin) * CanvasPlPr.Height / (yMax - yMin)
    End Function

    ''' <summary>
    ''' Inverse of XCanvasPlPr, turning a canvas x back into world units: 200 * 10 / 500 + 0 = 4 for
    ''' the example above.
    ''' </summary>
    Public Function XWorldPlPr(X As Single) As Single
        XWorldPlPr = X * (xMax - xMin) / CanvasPlPr.Width + xMin
    End Function

    ''' <summary>
    ''' Inverse of YCanvasPlPr, undoing the flip: 0 - (225 - 300) * 100 / 300 = 25, which recovers
    ''' the world y.
    ''' </summary>
    Public Function YWorldPlPr(Y As Single) As Single
        YWorldPlPr = yMin - (Y - CanvasPlPr.Height) * (yMax - yMin) / CanvasPlPr.Height
    End Function

    Private Sub CanvasPlPr_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles CanvasPlPr.MouseDown
        Dim hitResult As HitTestResult
        Dim ht As String = ""

        ' The click position is hit-tested against the canvas visuals. Only hits on named
        ' TextBlock labels act as buttons: they switch between profile and plan view, or between
        ' upper and lower pond, and then redraw.
        MousePoint = Mouse.GetPosition(CanvasPlPr)
        hitResult = VisualTreeHelper.HitTest(CanvasPlPr, MousePoint)
        ht = hitResult.VisualHit.GetValue(FrameworkElement.NameProperty)

        If hitResult.VisualHit.GetType() = GetType(TextBlock) Then
            ht = hitResult.VisualHit.GetValue(FrameworkElement.NameProperty)
            If ht = "PondProfile" Then
                PlanViewPond = False
                PlotHyd()
            ElseIf ht = "PondPlan" Then
                PlanViewPond = True
                PlotHyd()
            ElseIf ht = "UpperPond" Then
                UpperPondView = True
                PlotHyd()
            ElseIf ht = "LowerPond" Then
                UpperPondView = False
                PlotHyd()
            End If

        End If

    End Sub

    Private Sub EDLinesCheck_Click(sender As Object, e As RoutedEventArgs) Handles EDLinesCheck.Click
        PlotHyd()
    End Sub

    ''' <summary>
    ''' Builds each grid direction as one Path whose geometry is a chain of "M x,y L x,y" segments,
    ''' so two elements are added to Canvas1 rather than one per line.
    ''' </summary>
    Private Sub DrawGrid()
        ' this routine just draws a grid on the hec-hms basin and sub-basins
        Dim gridsteps As Integer = CInt(Canvas1.Width / gridsize)
        ' CInt rounds, so the step counts come from the nearest whole number of cells. With Width
        ' 800 and gridsize 50 there are 16 steps, which gives 17 vertical lines at x = 0..800.
        Dim gridstepD As Integer = CInt(Canvas1.Height / gridsize)
        Dim gridW As Integer, gridH As Integer, top As Integer

        gridW = 0
        top = 0
        gridH = CInt(Canvas1.Height)

        Dim myPath As New Path()

        ' sData, X1, Y1, X2 and Y2 are class-level fields, so this routine overwrites whatever
        ' values they held.
        sData = ""
        myPath.SnapsToDevicePixels = True
        myPath.Stroke = GridBrush
        myPath.StrokeThickness = 0.25

        Y1 = top
        Y2 = gridH

        For X = 0 To gridsteps
            X1 = gridW + X * gridsize
            ' Invariant culture keeps a dot as the decimal separator, which Geometry.Parse needs.
            ' A comma decimal would be read as a coordinate separator.
            sData = sData & " M " & Convert.ToString((X1), CultureInfo.InvariantCulture) & "," & Convert.ToString((Y1), CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString((X1), CultureInfo.InvariantCulture) & "," & Convert.ToString((Y2), CultureInfo.InvariantCulture)
        Next

        myPath.Data = Geometry.Parse(sData)
        Canvas1.Children.Add(myPath)

        Dim mypath2 As New Path()

        sData = ""
        mypath2.SnapsToDevicePixels = True
        mypath2.Stroke = GridBrush
        mypath2.StrokeThickness = 0.25

        X1 = gridW
        ' Horizontal lines end at the last vertical line, gridsteps * gridsize, rather than at
        ' Canvas1.Width. With Width 820 and gridsize 50 they stop at 800.
        X2 = gridW + gridsteps * gridsize
        For Y As Integer = 0 To gridstepD
            Y1 = top + Y * gridsize
            sData = sData & " M " & Convert.ToString((X1), CultureInfo.InvariantCulture) & "," & Convert.ToString((Y1), CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString((X2), CultureInfo.InvariantCulture) & "," & Convert.ToString((Y1), CultureInfo.InvariantCulture)
        Next

        mypath2.Data = Geometry.Parse(sData)
        Canvas1.Children.Add(mypath2)
    End Sub

    Private Sub ShowGridCheck_Click(sender As Object, e As RoutedEventArgs) Handles ShowGridCheck.Click
        RefreshBasinModel(True)
    End Sub

    ' Select precipitation return periods

    Private Sub RTNChkBox1_Click(sender As Object, e As RoutedEventArgs) Handles RTNChkBox1.Click
        ' Checkbox-to-slot mapping for ActiveP: boxes 1, 2, 3, 5, 10, 25, 50 and 100 set slots 1
        ' to 8. IsChecked.Value reads the nullable state of the toggle.
        ActiveP(1) = CType(RTNChkBox1, System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value
        RibbonSetReturnPeriod()
    End Sub

    Private Sub RTNChkBox2_Click(sender As Object, e As RoutedEventArgs) Handles RTNChkBox2.Click
        ActiveP(2) = CType(RTNChkBox2, System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value
        RibbonSetReturnPeriod()
    End Sub

    Private Sub RTNChkBox3_Click(sender As Object, e As RoutedEventArgs) Handles RTNChkBox3.Click
        ActiveP(3) = CType(RTNChkBox3, System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value
        RibbonSetReturnPeriod()
    End Sub

    Private Sub RTNChkBox5_Click(sender As Object, e As RoutedEventArgs) Handles RTNChkBox5.Click
        ActiveP(4) = CType(RTNChkBox5, System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value
        RibbonSetReturnPeriod()
    End Sub

    Private Sub RTNChkBox10_Click(sender As Object, e As RoutedEventArgs) Handles RTNChkBox10.Click
        ActiveP(5) = CType(RTNChkBox10, System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value
        RibbonSetReturnPeriod()
    End Sub

    Private Sub RTNChkBox25_Click(sender As Object, e As RoutedEventArgs) Handles RTNChkBox25.Click
        ActiveP(6) = CType(RTNChkBox25, System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value
        RibbonSetReturnPeriod()
    End Sub

    Private Sub RTNChkBox50_Click(sender As Object, e As RoutedEventArgs) Handles RTNChkBox50.Click
        ActiveP(7) = CType(RTNChkBox50, System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value
        RibbonSetReturnPeriod()
    End Sub

    Private Sub RTNChkBox100_Click(sender As Object, e As RoutedEventArgs) Handles RTNChkBox100.Click
        ActiveP(8) = CType(RTNChkBox100, System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value
        RibbonSetReturnPeriod()
    End Sub

    ''' <summary>
    ''' Runs after any return-period toggle. It marks the precipitation data unsaved and rebuilds
    ''' the result, option and table grids. Only when tab 0 is showing does it also clear drag and
    ''' selection state before choosing the next hydrograph. Tabs 1 and 2 skip that reset.
    ''' </summary>
    Private Sub RibbonSetReturnPeriod()
        INeedSaved.PrecipFile = True
        SetupQuickResultsGrid()
        SetupFPOptGrid()
        SetupRatModTable()
        Select Case TabControl1.SelectedIndex
            Case 0
                DragSelector = False
                CanvasSelectorMU()
                IsDragging = False
                ImHit = False
                ' HydSelections is cleared from 0 through MaxSelections inclusive.
                For X = 0 To MaxSelections
                    HydSelections(X) = 0
                Next
                GetNextHydrograph()
                ChooseInputTab()
            Case 1
            Case 2
        End Select
        SetupYearRadButs()
        Initialize()
    End Sub

    ''' <summary>
    ''' Item 0 is a placeholder string and items 1..NoStorms are ComboBoxItems, so combo index X
    ''' always holds storm X. The current storm is shaded light blue, and the selection returns to
    ''' the placeholder.
    ''' </summary>
    Private Sub LoadDesStormCombo()
        Dim Txt As String = ""
        DesStormCombo.Items.Clear()
        DesStormCombo.Items.Add("Choose design storm...")
        Dim Dur As String
        Dim subitem As ComboBoxItem
        For X = 1 To NoStorms
            subitem = New ComboBoxItem
            ' StmDur is in hours. 0 adds no suffix, 0.5 gives " - 30 min" and 24 gives " - 24 hr".
            If StmDur(X) = 0 Then
                Dur = ""
            ElseIf StmDur(X) < 1 Then
                Dur = " - " & StmDur(X) * 60 & " min"
            Else
                Dur = " - " & StmDur(X) & " hr"
            End If
            ' Storm index ranges choose the label prefix. Indices 13 to 20 all show "Huff B75"
            ' plus duration without DistName. Ranges 60 to 65, 87 to 88 and the Else case show
            ' DistName as it is.
            Select Case X
                Case 2 To 6
                    Txt = "SCS " & DistName(X) & Dur
                Case 7 To 12
                    Txt = "Bal " & DistName(X) & Dur
                Case 13 To 20
                    Txt = "Huff B75" & Dur
                Case 60 To 65
                    Txt = DistName(X) & Dur
                Case 66 To 79
                    Txt = "NRCS " & DistName(X) & Dur
                Case 80 To 86
                    Txt = "Florida " & DistName(X) & Dur
                Case 87 To 88
                    Txt = DistName(X) & Dur
                Case Else
                    Txt = DistName(X) & Dur
            End Select
            subitem.Content = Txt
            If X = StormIndex Then subitem.Background = System.Windows.Media.Brushes.LightBlue
            DesStormCombo.Items.Add(subitem)
        Next
        DesStormCombo.SelectedIndex = 0
    End Sub

    Private Sub DesStormCombo_DropDownClosed(sender As Object, e As EventArgs) Handles DesStormCombo.DropDownClosed
        ' Picking the placeholder or the storm already in use changes nothing and only resets the
        ' combo.
        If DesStormCombo.SelectedIndex = 0 Or DesStormCombo.SelectedIndex = StormIndex Then
            DesStormCombo.SelectedIndex = 0
            Exit Sub
        End If

        ' Storms longer than 48 hours are refused while the class-level Dur equals 1. This Dur is
        ' the field, not the local of the same name in LoadDesStormCombo.
        If StmDur(DesStormCombo.SelectedIndex) > 48 And Dur = 1 Then
            Msg = "The selected design storm requires a minimum Time Interval of 2-minutes."
            Msg = Msg & vbCr & vbCr & "You may change the Time Interval in Settings."
            MessageBox.Show(Msg, "Time Interval Too Short for This Design Storm", MessageBoxButton.OK, _
                MessageBoxImage.Warning)
            DesStormCombo.SelectedIndex = 0
        Else
            ' Exactly one ActiveStorm flag is moved. The old index is cleared before StormIndex
            ' changes. The combo is then rebuilt so the highlight follows the new storm.
            ActiveStorm(StormIndex) = False
            StormIndex = DesStormCombo.SelectedIndex
            ActiveStorm(StormIndex) = True
            LoadDesStormCombo()
            DesStormName.Text = GetRainfallName()
            StatusBarActiveStorm.Text = DesStormName.Text
            INeedSaved.PrecipFile = True
        End If
    End Sub

    ''' <summary>
    ''' Repeats the labelling rules of LoadDesStormCombo for StormIndex alone, so the name shown
    ''' outside the combo matches the combo entry. The two must change together.
    ''' </summary>
    Private Function GetRainfallName() As String
        Dim Dur As String = ""

        If StmDur(StormIndex) = 0 Then
            Dur = ""
        ElseIf StmDur(StormIndex) < 1 Then
            Dur = " - " & StmDur(StormIndex) * 60 & " min"
        Else
            Dur = " - " & StmDur(StormIndex) & " hr"
        End If
        Select Case StormIndex
            Case 2 To 6
                Return "SCS " & DistName(StormIndex) & Dur
            Case 7 To 12
                Return "Bal " & DistName(StormIndex) & Dur
            Case 13 To 20
                Return "Huff B75" & Dur
            Case 60 To 65
                Return DistName(StormIndex) & Dur
            Case 66 To 79
                Return "NRCS " & DistName(StormIndex) & Dur
            Case 80 To 86
                Return "Florida " & DistName(StormIndex) & Dur
            Case Else
                Return DistName(StormIndex) & Dur
        End Select
    End Function

    ''' <summary>
    ''' When no storm is chosen, the first storm with an ActiveStorm flag is taken. If none is
    ''' flagged, StormIndex stays 0.
    ''' </summary>
    Private Sub RefreshDesStormCombo()
        If StormIndex = 0 Then
            For X = 1 To NoStorms
                If ActiveStorm(X) = True Then
                    StormIndex = X
                    Exit For
                End If
            Next
        End If

        LoadDesStormCombo()
        DesStormName.Text = GetRainfallName()
        StatusBarActiveStorm.Text = DesStormName.Text
        DesStormCombo.SelectedIndex = 0
    End Sub

    Private Sub btnRainMaps_Click(sender As Object, e As RoutedEventArgs) Handles btnRainMaps.Click
        ' The address is handed to the shell, which opens it in the default handler.
        System.Diagnostics.Process.Start("https://www.stormdata.example/rainfall/")
    End Sub

    Private Sub MenuOpenPrecip_Click(sender As Object, e As RoutedEventArgs) Handles MenuOpenPrecip.Click
        Dim dlg As New Microsoft.Win32.OpenFileDialog()

        dlg.DefaultExt = ".pcp"
        dlg.Filter = "Precipitation file (.pcp)|*.pcp"

        ' Display open file dialog box
        Select Case dlg.ShowDialog

            Case True
                NoSolution = False
                ' OpenPrecipFile is expected to set NoSolution on failure. In that case the flag
                ' is reset and the path, settings and storm arrays stay unchanged.
                OpenPrecipFile(dlg.FileName)
                If NoSolution = True Then
                    NoSolution = False
                    Exit Sub
                End If
                PrecipFilename = IO.Path.GetFileName(dlg.FileName)
                PrecipFilePath = dlg.FileName
                My.Settings.PrecipFilePathSetting = PrecipFilePath
                ' The storm arrays are rebuilt before the year buttons and the storm combo, which
                ' display the new data.
                BuildStormArrays()
                SetupYearRadButs()
                RefreshDesStormCombo()
                StatusBarPrecipName.Text = PrecipFilename
                StatusBarPrecipName.ToolTip = PrecipFilePath

                Msg = PrecipFilename & " successfully loaded"
                MessageBox.Show(Msg, "Load Rainfall Precipitation", MessageBoxButton.OK, MessageBoxImage.None)

        End Select
    End Sub

    Private Sub MenuOpenIDF_Click(sender As Object, e As RoutedEventArgs) Handles MenuOpenIDF.Click
        Dim dlg As New Microsoft.Win32.OpenFileDialog()

        dlg.DefaultExt = ".idf"
        dlg.Filter = "Rainfall file (.idf)|*.idf"

        ' Display open file dialog box
        Select Case dlg.ShowDialog

            Case True
                NoSolution = False
                ' Same failure protocol as the precipitation loader. On success, the IDF path is
                ' saved to settings and BuildStormArrays runs before the status bar is updated.
                OpenIDFFile(dlg.FileName)
                If NoSolution = True Then
                    NoSolution = False
                    Exit Sub
                End If
                IdfFilename = IO.Path.GetFileName(dlg.FileName)
                IDFFilePath = dlg.FileName
                My.Settings.IDFFilePathSetting = IDFFilePath
                BuildStormArrays()
                StatusBarIDFName.Text = IdfFilename
                StatusBarIDFName.ToolTip = IDFFilePath
                Msg = IdfFilename & " successfully loaded"
                MessageBox.Show(Msg, "Load IDF Curves", MessageBoxButton.OK, MessageBoxImage.None)
        End Select
    End Sub

    Private Sub MenuOpenCDS_Click(sender As Object, e As RoutedEventArgs) Handles MenuOpenCDS.Click
        Dim dlg As New Microsoft.Win32.OpenFileDialog()

        dlg.DefaultExt = ".cds"
        dlg.Filter = "Custom Design Storm file (.cds)|*.cds"

        Select Case dlg.ShowDialog
            Case True
                ' Storm slots 21 to 30 hold custom storms. The arrays are cloned first so a failed
                ' load can put the previous contents back by reassigning the clones.
                Dim OldPt As Object = Pt.Clone()
                Dim OldPr As Object = Pr.Clone()
                Dim OldDistName As Object = DistName.Clone()
                Dim OldStmDur As Object = StmDur.Clone()
                Dim OldStmTI As Object = StmTI.Clone()
                ' Each custom slot is cleared before parsing: its Y = 0 points 0..Pts, its
                ' duration and its interval. Its name is set to "My Custom Storm n", where n = I -
                ' 20, so slot 21 becomes storm 1.
                For I As Integer = 21 To 30
                    Y = 0
                    For X = 0 To Pts
                        Pt(I, X, Y) = 0
                        Pr(I, X, Y) = 0
                    Next
                    DistName(I) = "My Custom Storm " & (Str(I - 20))
                    StmDur(I) = 0
                    StmTI(I) = 0
                Next
                NoSolution = False
                OpenCustomStormFile(dlg.FileName)
                If NoSolution = True Then
                    NoSolution = False
                    Pt = OldPt
                    Pr = OldPr
                    DistName = OldDistName
                    StmDur = OldStmDur
                    StmTI = OldStmTI
                    Exit Sub
                End If
                CustomStormFilename = IO.Path.GetFileName(dlg.FileName)
                CustomStormFilePath = dlg.FileName
                My.Settings.CustomStormFilePathSetting = CustomStormFilePath
                Dim OldStrmIndex As Integer = StormIndex
                ' CustomStorm works on the storm in StormIndex, so the field itself is stepped
                ' through 21..30 and then restored to the user's storm.
                For StormIndex = 21 To 30
                    CustomStorm()
                Next
                StormIndex = OldStrmIndex

                RefreshDesStormCombo()
                StatusBarCustomName.Text = CustomStormFilename
                StatusBarCustomName.ToolTip = CustomStormFilePath
                Msg = CustomStormFilename & " successfully loaded"
                MessageBox.Show(Msg, "Load Custom Design Storms", MessageBoxButton.OK, MessageBoxImage.None)

                ' Searches Precip over rows 1..Idf and custom columns 21..30 for the first
                ' positive value. The warning appears only when every one of those entries is zero
                ' or less.
                Dim total As Single = 0
                For Y = 1 To Idf
                    For X = 21 To 30
                        total = Precip(X, Y)
                        If total > 0 Then Exit For
                    Next
                    If total > 0 Then Exit For
                Next
                If total = 0 Then
                    Msg = "There are no total rainfall values assigned."
                    Msg = Msg & vbCr & "Please review Precipitation in the Rainfall Wizard."
                    MessageBox.Show(Msg, "Load Custom Design Storms", MessageBoxButton.OK, _
                        MessageBoxImage.Warning)
                End If
        End Select
    End Sub

    Private Sub btnMalcom_Click(sender As Object, e As RoutedEventArgs) Handles btnMalcom.Click
        ' A zero or negative HNo is treated as slot 1. A slot is free when HydType is Nothing,
        ' which VB string comparison treats the same as "".
        If HNo <= 0 Then HNo = 1
        If HNo <= MaxHyd And HydType(HNo) = Nothing Then
            If HNo <= 0 Then HNo = 1
            HydType(HNo) = "Malcom"
            InflowA(HNo) = 0
            InflowB(HNo) = 0
            AddNewHydrograph()
            SetUpTableGrid()
            SetupChartList()
            GetNextHydrograph()
            ' GridTable rows are zero-based, so hydrograph HNo is row HNo - 1.
            GridTable.Select(HNo - 1, 1, True)
            ChooseInputTab()
        ElseIf HydType(HNo) <> "" Then
            MessageBox.Show("Hydrograph " & HNo.ToString & " already exists. Please unselect.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Else
            MessageBox.Show("Not enough remaining hydrographs. " & MaxHyd.ToString & " is the maximum.", "Basin Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
    End Sub

    Private Sub malcomButOk_Click(sender As Object, e As RoutedEventArgs) Handles malcomButOk.Click

        ' Fields are checked in order. Each failure focuses the offending control and exits, but
        ' values accepted earlier, such as prefix, name and area, have already been written to
        ' their arrays.
        If RadMalcomNone.IsChecked Then
            HydNamePrefix(HNo) = 0
        ElseIf RadMalcomPre.IsChecked Then
            HydNamePrefix(HNo) = 1
        ElseIf RadMalcomPost.IsChecked Then
            HydNamePrefix(HNo) = 2
        End If

        If malcomhydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            malcomhydname.Focus()
            Exit Sub
        Else
            HydName(HNo) = malcomhydname.Text
        End If

        ' Val returns 0 for non-numeric text, so blank or non-numeric input fails every "> 0"
        ' test.
        If Val(malcomda.Text) <= 0 Then
            MessageBox.Show("Runoff Area must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            malcomda.Focus()
            Exit Sub
        Else
            AR(HNo) = Val(malcomda.Text)
        End If

        ' CN holds a runoff coefficient in (0, 1] here. The curve number goes to MalcomCN and must
        ' lie in (0, 100].
        If Val(malcomc.Text) <= 0 Or Val(malcomc.Text) > 1 Then
            MessageBox.Show("Runoff Coefficient must be between 0 and 1", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            malcomc.Focus()
            Exit Sub
        Else
            CN(HNo) = Val(malcomc.Text)
        End If

        TcMethod(HNo) = CType(malcomtcmethod.SelectedItem, ComboBoxItem).Content.ToString

        If Val(malcomtc.Text) <= 0 Then
            MessageBox.Show("Time of concentration must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            ' With a "User" method the time box gets focus. Any other method sends focus to the
            ' button that computes the value.
            Select Case TcMethod(HNo)
                Case "User"
                    malcomtc.Focus()
                Case Else
                    malcombuttc.Focus()
            End Select
            Exit Sub
        Else
            Tc(HNo) = Val(malcomtc.Text)
        End If

        If Val(malcomtc.Text) <= 0 Then
            MessageBox.Show("Time of concentration must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            malcomtc.Focus()
            Exit Sub
        Else
            Tc(HNo) = Val(malcomtc.Text)
        End If

        If Val(malcomcnum.Text) <= 0 Or Val(malcomcnum.Text) > 100 Then
            MessageBox.Show("Curve Number must be between 0 and 100", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            malcomcnum.Focus()
            Exit Sub
        Else
            MalcomCN(HNo) = Val(malcomcnum.Text)
        End If

        ' StormIndex is replaced by the first active storm, which is the storm ComputeMalcomHyd is
        ' run with. If no storm is active, the hydrograph is not computed.
        StormIndex = 0
        For X = 1 To NoStorms
            If ActiveStorm(X) = True Then
                StormIndex = X
                Exit For
            End If
        Next
        If StormIndex = 0 Then
            MessageBox.Show("There are no activated storms.", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If

        MalcomBar.Visibility = Visibility.Visible
        MalcomBar.Minimum = 0
        MalcomBar.Maximum = 100
        MalcomBar.Value = 0
        Dim progress As Double = 0
        Dim updateProgress As New UpdateProgressBarDelegate(AddressOf MalcomBar.SetValue)
        ' Raises the bar by 0.2 per pass, about 500 passes, through Dispatcher.Invoke at
        ' Background priority so that rendering can run between steps. ProgressBar coerces Value
        ' to Maximum, so the loop ends once progress passes 100.
        Do Until MalcomBar.Value = MalcomBar.Maximum
            progress += 0.2
            Dispatcher.Invoke(updateProgress,
                DispatcherPriority.Background, New Object() {ProgressBar.ValueProperty, progress})
        Loop
        MalcomBar.Visibility = Visibility.Hidden

        ' Computation comes first. The centre of mass, plan labels, tables, chart and chart list
        ' are then refreshed from the new hydrograph, and the project is marked unsaved.
        ComputeMalcomHyd()
        CalcCenterOfMass(HNo)
        DrawPlanLabels(HNo)
        SetUpTableGrid()
        UpdateQuickResultsGrid(HNo)
        PlotHyd()
        SetupChartList()
        INeedSaved.ProjectFile = True
        SetupMalcomInput()

    End Sub

    Private Sub malcombuttc_Click(sender As Object, e As RoutedEventArgs) Handles malcombuttc.Click
        ' Only "TR55" opens a dialog. MyOrigin is "Malcom" while it is open and is cleared after.
        ' "FAA" opens nothing but still refreshes the box, and any other method leaves it
        ' unchanged.
        Select Case CType(malcomtcmethod.SelectedItem, ComboBoxItem).Content.ToString
            Case "TR55"
                MyOrigin = "Malcom"
                Dim TR55 As New TR55
                TR55.ShowDialog()
                MyOrigin = ""
            Case "FAA"
            Case Else
                Exit Sub
        End Select
        ' The box shows Tc(HNo) with one to two decimals. 12 shows as "12.0" and 12.345 as
        ' "12.35".
        malcomtc.Text = Format(Tc(HNo), "0.0#")
    End Sub

End Class
