' Handles the profile view's controls and the project file menu commands for the main window. The
' four arrow buttons move the lower and upper section limits of the profile, StartSecProf and
' EndSecProf, across sections whose type is "Channel". The display checkboxes redraw the profile
' through PlotProf. The canvas tracks the mouse in world units and opens the clicked section for
' editing. Save, Save As and Open are gated on the registration setting, and opening a file clears
' the current project before loading and initializing the new one.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports RibbonControlsLibrary

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Profile"
    ''' <summary>
    ''' Moves the lower limit down by one section, or by two if the nearer one is not a Channel. For
    ''' example, 5 becomes 3 when section 4 is not a Channel and section 3 is. The limits are frozen
    ''' while all sections are shown.
    ''' </summary>
    Private Sub ButProfDnDn_Click(sender As Object, e As RoutedEventArgs) Handles ButProfDnDn.Click ' Decrease Down Profile End Section
        If CheckProfAll.IsChecked Then Exit Sub
        If StartSecProf = 1 Then
            Exit Sub
        End If
        If SectionType(StartSecProf - 1) = "Channel" Then
            StartSecProf = StartSecProf - 1
        ElseIf SectionType(StartSecProf - 2) = "Channel" Then
            StartSecProf = StartSecProf - 2
        End If
        ' Keeps the lower limit at section 1 or above after a two-step move.
        If StartSecProf < 1 Then StartSecProf = 1
        ProfSecDn.Content = StartSecProf.ToString
        PlotProf()
    End Sub

    ''' <summary>
    ''' The lower limit must stay strictly below EndSecProf, so each step is checked against it. If
    ''' neither neighbour qualifies, the limit is unchanged but the profile is still redrawn.
    ''' </summary>
    Private Sub ButProfDnUp_Click(sender As Object, e As RoutedEventArgs) Handles ButProfDnUp.Click 'Increase Down Profile End Section
        If CheckProfAll.IsChecked Then Exit Sub
        If StartSecProf + 1 = EndSecProf Then
            Exit Sub
        End If
        If SectionType(StartSecProf + 1) = "Channel" And StartSecProf + 1 < EndSecProf Then
            StartSecProf = StartSecProf + 1
        ElseIf SectionType(StartSecProf + 2) = "Channel" And StartSecProf + 2 < EndSecProf Then
            StartSecProf = StartSecProf + 2
        End If
        ProfSecDn.Content = StartSecProf.ToString

        PlotProf()
    End Sub

    ''' <summary>
    ''' The early exit already ensures EndSecProf - 1 stays above StartSecProf, so only the two-step
    ''' branch needs its own bound check.
    ''' </summary>
    Private Sub ButProfUpDn_Click(sender As Object, e As RoutedEventArgs) Handles ButProfUpDn.Click 'Decrease Up Profile End Section
        If CheckProfAll.IsChecked Then Exit Sub
        If EndSecProf - 1 = StartSecProf Then
            Exit Sub
        End If
        If SectionType(EndSecProf - 1) = "Channel" Then
            EndSecProf = EndSecProf - 1
        ElseIf SectionType(EndSecProf - 2) = "Channel" And EndSecProf - 2 > StartSecProf Then
            EndSecProf = EndSecProf - 2
        End If
        ProfSecUp.Content = EndSecProf.ToString

        PlotProf()
    End Sub

    ''' <summary>
    ''' Moves the upper limit up toward TotSec, skipping one non-Channel section when the next but
    ''' one is a Channel.
    ''' </summary>
    Private Sub ButProfUpUp_Click(sender As Object, e As RoutedEventArgs) Handles ButProfUpUp.Click  'Increase Up Profile End Section
        If CheckProfAll.IsChecked Then Exit Sub
        If EndSecProf = TotSec Then
            Exit Sub
        End If
        If SectionType(EndSecProf + 1) = "Channel" Then
            EndSecProf = EndSecProf + 1
        ElseIf SectionType(EndSecProf + 2) = "Channel" And EndSecProf + 2 <= TotSec Then
            EndSecProf = EndSecProf + 2
        End If
        If EndSecProf > TotSec Then EndSecProf = TotSec
        ProfSecUp.Content = EndSecProf.ToString

        PlotProf()
    End Sub
    ''' <summary>
    ''' MousePoint is saved here because MouseUp hit-tests at this point rather than the release
    ''' position. With the "0.0#" format, 12.345 shows as 12.35 and 3 shows as 3.0.
    ''' </summary>
    Private Sub CanvasPr_MouseMove(sender As Object, e As MouseEventArgs) Handles CanvasPr.MouseMove
        If TotSec > 0 Then
            MousePoint = Mouse.GetPosition(CanvasPr)
            XText.Text = "X = " + Format(XWorldPr(MousePoint.X), "0.0#") + " " + UnitFeet
            YText.Text = "Y = " + Format(YWorldPr(MousePoint.Y), "0.0#") + " " + UnitFeet
        Else
            XText.Text = ""
            YText.Text = ""
        End If
    End Sub
    Private Sub CheckProfOB_Click(sender As Object, e As RoutedEventArgs) Handles CheckProfOB.Click
        PlotProf()
    End Sub

    Private Sub CheckProfWS_Click(sender As Object, e As RoutedEventArgs) Handles CheckProfWS.Click
        PlotProf()
    End Sub

    Private Sub CheckProfYc_Click(sender As Object, e As RoutedEventArgs) Handles CheckProfYc.Click
        PlotProf()
    End Sub

    Private Sub CheckProfSec_Click(sender As Object, e As RoutedEventArgs) Handles CheckProfSec.Click
        PlotProf()
    End Sub

    ''' <summary>
    ''' A hit counts only on a Path or TextBlock whose Name starts with "Section". Its last three
    ''' characters are the section number, so "Section012" selects section 12.
    ''' </summary>
    Private Sub CanvasPr_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles CanvasPr.MouseUp
        result = VisualTreeHelper.HitTest(CanvasPr, MousePoint)
        If result.VisualHit.GetType = GetType(System.Windows.Shapes.Path) Or result.VisualHit.GetType = GetType(TextBlock) Then
            Dim st As String = result.VisualHit.GetValue(NameProperty)
            If Not Strings.Left(st, 7) = "Section" Then
                Exit Sub
            End If
            SecNo = CInt(Right(st, 3))
            SetupSectionInputGrid()
            ' Switches from the Reaches tab to the Section tab so the grid just filled for SecNo
            ' is visible.
            If TabReaches.IsSelected = True Then
                TabSection.IsSelected = True
            End If
            PlotProf()
        End If
    End Sub

    Private Sub CheckProfEGL_Click(sender As Object, e As RoutedEventArgs) Handles CheckProfEGL.Click
        PlotProf()
    End Sub

    Private Sub CheckProfAll_Click(sender As Object, e As RoutedEventArgs) Handles CheckProfAll.Click
        PlotProf()
    End Sub
#End Region

#Region "Project File"
    Private Sub MenuSaveAs_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveAs.Click
        ' The setting is read again after the Register dialog closes, so saving continues only if
        ' registration succeeded.
        If Not My.Settings.IsReg Then
            Dim dlg As New Register
            dlg.ShowDialog()
            If Not My.Settings.IsReg Then
                Exit Sub
            End If
        End If
        SaveDialog()
    End Sub

    Private Sub MenuSave_Click(sender As Object, e As RoutedEventArgs) Handles MenuSave.Click
        If Not My.Settings.IsReg Then
            Dim dlg As New Register
            dlg.ShowDialog()
            If Not My.Settings.IsReg Then
                Exit Sub
            End If
        End If

        ' Saves straight to the known file only when both the name and the full path are set;
        ' otherwise the user picks a location.
        If Not CSFilename = Nothing And Not CSFilePath = Nothing Then
            SaveProjectFileNew()
        Else
            SaveDialog()
        End If

    End Sub

    Private Sub MenuOpen_Click(sender As Object, e As RoutedEventArgs) Handles MenuOpen.Click
        ' Registered users are offered a chance to save first. If SaveProjectDialog sets
        ' LetsCancel, the open is abandoned and the flag is cleared for the next time.
        If My.Settings.IsReg Then
            LetsCancel = False
            SaveProjectDialog()
            If LetsCancel Then
                LetsCancel = False
                Exit Sub
            End If
        End If
        OpenCSDialog()
    End Sub

    Sub OpenCSDialog()
        Dim dlg As New OpenFileDialog

        ' Set filter for file extension and default file extension 
        dlg.DefaultExt = ".chs"
        ' Only .chs project files are listed.
        dlg.Filter = "Channel Studio file (.chs)|*.chs"


        ' Display OpenFileDialog by calling ShowDialog method 
        Dim result = dlg.ShowDialog


        ' Get the selected file name 
        If result = True Then
            ' Open document 
            NewProject()
            Dim filename As String = dlg.FileName
            ' CSFilename keeps just the file name, while CSFilePath keeps the full path that the
            ' save methods use.
            CSFilename = System.IO.Path.GetFileName(dlg.FileName)
            CSFilePath = dlg.FileName

            ' NewProject runs first so the load starts from an empty project, and Initialize runs
            ' afterwards to set up the window from the loaded data.
            OpenProjectFile()
            Call Initialize()
            ' OpenProjectFile marks a project read whole as saved; its results must be recomputed.
            ResultsAreCurrent = False

        End If
    End Sub
#End Region
End Class
