' Drives the main window's recent-project list, the culvert plot view buttons, the ribbon and the
' plot coordinate mapping. Removing a recent entry shifts the saved paths up a slot and refreshes
' the list's file names. Each culvert view button selects the plot tab, sizes CanvasCu to its host
' grid, shows that view's overlay checkboxes, then refreshes the output grid and redraws for the
' selected row. The world-to-canvas functions share the xMin/xMax/yMin/yMax limits, so the
' plotting code must set those before any point is mapped.
Imports C1.WPF.FlexGrid
Imports C1.WPF.FlexGrid.Export
Imports C1.WPF.C1Chart

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ' MainWindow 
    ' Miscellaneous code - open recent projects, tabbed window, windows-pictionary


    '1 Private variables
#Region "Private Variables"
#End Region

    '2 Window open/close
#Region "Window Open/Close"
#End Region

    '3 Recent project list
#Region "Recent Project List"

    ''' <summary>
    ''' Removes the selected entry from the five-slot recent list by moving each later path up one
    ''' slot and blanking slot 4. For example, with paths A, B, C, D, E and index 1 selected, the
    ''' slots become A, C, D, E and an empty path.
    ''' </summary>
    Private Sub MenuRecentProjList_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles MenuRecentProjList.Click
        ' The index is read before the selection is cleared, because clearing sets SelectedIndex
        ' to -1; with nothing selected no Case matches and nothing changes.
        Dim g As Integer = RecentProjList.SelectedIndex
        RecentProjList.SelectedIndex = -1
        ' Each case copies only the slots at and after the removed one, so entries before it keep
        ' their paths and list text.
        Select Case g
            Case 0
                My.Settings.MrfFilePath0 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                ' List items are rebuilt as bare file names from the shifted settings, down to the
                ' removed index only.
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString())
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString())
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString())
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString())
                RecentProjList.Items(0) = System.IO.Path.GetFileName(My.Settings.MrfFilePath0.ToString())
            Case 1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString())
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString())
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString())
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString())
            Case 2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString())
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString())
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString())
            Case 3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString())
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString())
            ' The last slot has nothing after it to shift, so it is just blanked.
            Case 4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString())
        End Select
    End Sub

#End Region

    '4 Pictionary windows & Tabs
#Region "Pictionary Window - General"

    ''' <summary>
    ''' Shows the profile view, the only view here that offers the HGL, CDL and EGL overlay
    ''' checkboxes.
    ''' </summary>
    Private Sub RadButCulvProfile_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles RadButCulvProfile.Checked
        ' Checked can fire while the window is still being built, before the canvas and grid can
        ' be sized or filled, so the work waits until the window has loaded.
        If Me.IsLoaded Then
            CulvTabPlot.IsSelected = True
            ' The canvas is sized, laid out, then sized again, so it picks up any change to the
            ' host grid's actual size after the layout pass.
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CanvasCu.UpdateLayout()
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CheckHGLCulv.Visibility = System.Windows.Visibility.Visible
            CheckCDLCulv.Visibility = System.Windows.Visibility.Visible
            CheckEGLCulv.Visibility = System.Windows.Visibility.Visible
            CheckChCulv.Visibility = System.Windows.Visibility.Collapsed
            ' The one-based row number is taken before the output grid is refreshed, so the same
            ' row can be selected again afterwards and passed to UpdateCulvPlotData.
            Dim h As Integer = CulvOutputGrid.Selection.BottomRow + 1
            UpdateCulvOutputGrid()
            CulvOutputGrid.Select(h - 1, 0)
            UpdateCulvPlotData(h)
            ' PlotDirectorCulv runs last, after the canvas size and plot data for the row are set.
            PlotDirectorCulv()
        End If
    End Sub

    ''' <summary>
    ''' Section view, which offers only the CheckChCulv overlay.
    ''' </summary>
    Private Sub RadButCulvSect_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles RadButCulvSect.Checked
        If Me.IsLoaded Then
            CulvTabPlot.IsSelected = True
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CanvasCu.UpdateLayout()
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CheckHGLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckCDLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckEGLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckChCulv.Visibility = System.Windows.Visibility.Visible
            Dim h As Integer = CulvOutputGrid.Selection.BottomRow + 1
            UpdateCulvOutputGrid()
            CulvOutputGrid.Select(h - 1, 0)
            UpdateCulvPlotData(h)
            PlotDirectorCulv()
        End If
    End Sub

    ''' <summary>
    ''' Plan view, with every overlay checkbox hidden; otherwise the same steps as the profile view.
    ''' </summary>
    Private Sub RadButCulvPlan_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles RadButCulvPlan.Checked
        If Me.IsLoaded Then
            CulvTabPlot.IsSelected = True
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CanvasCu.UpdateLayout()
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CheckHGLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckCDLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckEGLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckChCulv.Visibility = System.Windows.Visibility.Collapsed
            Dim h As Integer = CulvOutputGrid.Selection.BottomRow + 1
            UpdateCulvOutputGrid()
            CulvOutputGrid.Select(h - 1, 0)
            UpdateCulvPlotData(h)
            PlotDirectorCulv()
        End If
    End Sub

    ''' <summary>
    ''' Rating view, which also hides all four overlay checkboxes.
    ''' </summary>
    Private Sub RadButCulvRating_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles RadButCulvRating.Checked
        If Me.IsLoaded Then
            CulvTabPlot.IsSelected = True
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CanvasCu.UpdateLayout()
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CheckHGLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckCDLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckEGLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckChCulv.Visibility = System.Windows.Visibility.Collapsed
            Dim h As Integer = CulvOutputGrid.Selection.BottomRow + 1
            UpdateCulvOutputGrid()
            CulvOutputGrid.Select(h - 1, 0)
            UpdateCulvPlotData(h)
            PlotDirectorCulv()
        End If
    End Sub

    ''' <summary>
    ''' Scour view, which offers only the HGL overlay.
    ''' </summary>
    Private Sub RadButCulvScour_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles RadButCulvScour.Checked
        If Me.IsLoaded Then
            CulvTabPlot.IsSelected = True
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CanvasCu.UpdateLayout()
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CheckHGLCulv.Visibility = System.Windows.Visibility.Visible
            CheckCDLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckEGLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckChCulv.Visibility = System.Windows.Visibility.Collapsed
            Dim h As Integer = CulvOutputGrid.Selection.BottomRow + 1
            UpdateCulvOutputGrid()
            CulvOutputGrid.Select(h - 1, 0)
            UpdateCulvPlotData(h)
            PlotDirectorCulv()
        End If
    End Sub

    ''' <summary>
    ''' Apron view, matching the scour view in showing only the HGL overlay.
    ''' </summary>
    Private Sub RadButCulvApron_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles RadButCulvApron.Checked
        If Me.IsLoaded Then
            CulvTabPlot.IsSelected = True
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CanvasCu.UpdateLayout()
            CanvasCu.Height = CulvPlotgd.ActualHeight
            CanvasCu.Width = CulvPlotgd.ActualWidth
            CheckHGLCulv.Visibility = System.Windows.Visibility.Visible
            CheckCDLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckEGLCulv.Visibility = System.Windows.Visibility.Collapsed
            CheckChCulv.Visibility = System.Windows.Visibility.Collapsed
            Dim h As Integer = CulvOutputGrid.Selection.BottomRow + 1
            UpdateCulvOutputGrid()
            CulvOutputGrid.Select(h - 1, 0)
            UpdateCulvPlotData(h)
            PlotDirectorCulv()
        End If
    End Sub

#End Region


    '-0005
    '5 Ribbon
#Region "Ribbon"

    ''' <summary>
    ''' On mouse-up, the ribbon's selected index 0, 1 or 2 is copied to MainTab, so the two stay on
    ''' the same page; any other index leaves MainTab as it is.
    ''' </summary>
    Private Sub Ribbon_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Ribbon.MouseUp
        Select Case Ribbon.SelectedIndex
            Case 0
                MainTab.SelectedIndex = 0
            Case 1
                MainTab.SelectedIndex = 1
            Case 2
                MainTab.SelectedIndex = 2
        End Select
    End Sub

    ' -0005
#End Region

    '-0005
    '6 Culvert Calculation and Status Checking
#Region "Culvert Calculation and Status Checking"


#End Region


    '6 Plot Setup - General
#Region "Plot Setup - General"

#Region "Axes Limits"
#End Region

    ''' <summary>
    ''' Linear map from world X to CanvasCu pixels: xMin goes to 0 and xMax to the canvas width.
    ''' With xMin 0, xMax 100 and width 500, X = 20 gives 100.
    ''' </summary>
    Public Function XCanvas(X As Single) As Single
        Return CSng((X - xMin) * CanvasCu.Width / (xMax - xMin))
    End Function

    ''' <summary>
    ''' Maps world Y to canvas pixels with a flip, because canvas Y grows downward: yMin goes to the
    ''' bottom edge and yMax to the top. With yMin 0, yMax 10 and height 200, Y = 2.5 gives 200 - 50
    ''' = 150.
    ''' </summary>
    Public Function YCanvas(Y As Single) As Single
        Return CSng(CanvasCu.Height - (Y - yMin) * CanvasCu.Height / (yMax - yMin))
    End Function

    ''' <summary>
    ''' Inverse of XCanvas, turning a canvas X back into a world X. With the same limits, 100 gives
    ''' 100 * 100 / 500 + 0 = 20.
    ''' </summary>
    Public Function XWorld(X As Single) As Single
        Return CSng(X * (xMax - xMin) / CanvasCu.Width + xMin)
    End Function

    ''' <summary>
    ''' Inverse of YCanvas, undoing the flip. With the same limits, 150 gives 0 - (150 - 200) * 10 /
    ''' 200 = 2.5.
    ''' </summary>
    Public Function YWorld(Y As Single) As Single
        Return CSng(yMin - (Y - CanvasCu.Height) * (yMax - yMin) / CanvasCu.Height)
    End Function

    ''' <summary>
    ''' Same mapping as XCanvas, but scaled to CanvasCh's width while using the shared world limits.
    ''' </summary>
    Public Function XCanvasCh(X As Single) As Single
        Return CSng((X - xMin) * CanvasCh.Width / (xMax - xMin))
    End Function

    ''' <summary>
    ''' Same flipped mapping as YCanvas, scaled to CanvasCh's height.
    ''' </summary>
    Public Function YCanvasCh(Y As Single) As Single
        Return CSng(CanvasCh.Height - (Y - yMin) * CanvasCh.Height / (yMax - yMin))
    End Function

#End Region


End Class
