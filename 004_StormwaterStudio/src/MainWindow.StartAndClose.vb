' Handles the main window's startup and shutdown. After the first render it runs a registration
' and expiry check against My.Settings, titles the window, and loads sample data when
' unregistered. Initialize refreshes the title and status bar from shared project fields. On
' closing, unless ExitFromMenu was set by the Exit menu item, the user confirms; the project is
' then offered for saving, view and design options are written back to My.Settings, and the
' application shuts down.
Imports C1.WPF.C1Chart
Imports System.Windows

Partial Public Class MainWindow
    Inherits Global.System.Windows.Window

    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            ' Runs after the window is first drawn, so the registration dialog appears over a
            ' visible main window; IsReg is read again afterwards because the dialog may change
            ' it.
            If My.Settings.IsReg = False Then
                Dim fRegister As New Register
                fRegister.ShowDialog()
                If My.Settings.IsReg = True Then
                    SetWindowTitle()
                End If
            End If
            ' "And" evaluates both sides; any exception in this check is shown in a message box
            ' and startup still continues to the title and sample-data steps below.
            If My.Settings.SerialNumber.StartsWith("Sub") And My.Settings.IsReg = True Then
                Dim n As Date = CDate(Date.Now.ToString("u"))
                Dim o As Date = My.Settings.ExpDate
                Dim r As Object = Date.Compare(n.Date, o.Date)
                ' Compare is zero or negative while today is on or before ExpDate. Past it, a
                ' seven-day grace applies: with ExpDate on the 1st, on the 5th the gap is 4 days
                ' and nothing happens; on the 10th it is 9 days, so ActivateEDDProduct runs.
                Select Case r
                    Case Is <= 0 : Exit Select
                    Case Is > 0
                        If (n.Date - o.Date).Days > 7 Then
                            ActivateEDDProduct("License Check", My.Settings.SerialNumber)
                            ' ExpDate is reread because the activation call may have updated it;
                            ' registration is dropped and saved only if the gap is still over
                            ' seven days.
                            o = My.Settings.ExpDate
                            If (n.Date - o.Date).Days > 7 Then
                                My.Settings.IsReg = False
                                My.Settings.Save()
                            End If
                        End If
                        Exit Select
                End Select
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Called unconditionally so the title reflects the final IsReg state even after an
        ' exception.
        SetWindowTitle()
        If Not My.Settings.IsReg Then LoadSampleProjectData()
    End Sub

    Public Sub SetWindowTitle()
        ' The title source is the file name, then the project title, then "New Project"; the
        ' placeholder text "Enter Project Name..." counts as no title.
        If SwsFilename = Nothing Then
            If ProjTitle = Nothing Or ProjTitle = "Enter Project Name..." Then
                Title = "New Project - " & ProdName
            Else
                Title = ProjTitle & " - " & ProdName
            End If
        Else
            Title = SwsFilename & " - " & ProdName
        End If
        ' The suffix is appended directly, e.g. "Pond A - " & ProdName & AppVersion when
        ' registered.
        If Not My.Settings.IsReg Then
            Title += "- Trial Version"
        Else
            Title += AppVersion
        End If
    End Sub

    Public Sub Initialize()
        SetWindowTitle()
        StatusBarProjTitle.Text = ProjTitle
        If IdfFilename = Nothing Then
            StatusBarIDFName.Text = "IDF not loaded"
        Else
            StatusBarIDFName.Text = "Rainfall: " & IdfFilename
        End If
        SelRectDrag.Visibility = Visibility.Hidden
        ' Val gives 0 for empty or non-numeric RtnP, so e.g. RtnP "10" shows "Frequency = 10-yr"
        ' and anything else shows None.
        If Val(RtnP) > 0 Then
            StatusBarActiveStorm.Text = "Frequency = " & Format(RtnP, "##0") & "-yr"
        Else
            StatusBarActiveStorm.Text = "Frequency = None"
        End If
        StatusBarNoLines.Text = "Total Lines = " & Format(LastLineNo, "##0")
        StatusBarDx.Text = ""
        StatusBarDy.Text = ""
        DrArea.Text = ""
        LabelILineNo.Content = "Line 0"
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' ExitFromMenu is set by MenuExit_Click, so only closes started elsewhere (such as the
        ' title bar) ask for confirmation.
        If ExitFromMenu = False Then
            Dim Dlgresult As Object = MessageBox.Show("Exit Stormwater Studio?", "Close Stormwater Studio", MessageBoxButton.YesNo, MessageBoxImage.Question)
            Select Case Dlgresult
                Case MessageBoxResult.No
                    ' Cancelling returns before any project save or settings write.
                    e.Cancel = True
                    Exit Sub
                Case MessageBoxResult.Yes

            End Select
        End If
        SaveProjectDialog()
        ' RestoreBounds keeps the normal-state size and position even when the window is maximized
        ' or minimized.
        My.Settings.WindowPosition = Me.RestoreBounds
        My.Settings.SettingShowInletIds = MenuInletIDs.IsChecked
        My.Settings.SettingShowLineIds = MenuLineIDs.IsChecked
        My.Settings.SettingShowLineNos = MenuLineNumbers.IsChecked
        My.Settings.SettingShowGutters = MenuGutterLines.IsChecked
        My.Settings.SettingShowUserLab = MenuShowDrainage.IsChecked
        My.Settings.SettingGoMetric = GoMetric
        My.Settings.SettingMCV = MCV
        My.Settings.SettingMCVZeroOut = MCVZeroOut
        My.Settings.SettingVD = VD
        My.Settings.SettingVDMax = VDMax
        My.Settings.SettingMnPS = MnPS
        My.Settings.SettingMxPS = MxPS
        My.Settings.SettingAlign = Align
        My.Settings.SettingOmit21 = Omit21
        My.Settings.SettingOmit27 = Omit27
        My.Settings.SettingOmit33 = Omit33
        My.Settings.SettingMinSlope = MinSlope
        My.Settings.SettingMaxSlope = MaxSlope
        My.Settings.SettingElevDrop = ElevDrop
        My.Settings.SettingDPipeNv = DPipeNv
        My.Settings.SettingDBenching = DBenching
        My.Settings.SettingPipeDecrease = PipeDecrease
        My.Settings.SettingClogCurb = ClogCurb
        My.Settings.SettingClogGrate = ClogGrate
        My.Settings.SettingClogCurbSag = ClogCurbSag
        My.Settings.SettingClogGrateSag = ClogGrateSag
        My.Settings.SettingNVI = NVI
        My.Settings.SettingDesignD = DesignD
        My.Settings.SettingMaxSpread = MaxSpread
        My.Settings.SettingDInletLen = DInletLength
        My.Settings.SettingDThroatHt = DThroatHt
        My.Settings.SettingDCurbOpening = DCurbOpening
        My.Settings.SettingDGrateArea = DGrateArea
        My.Settings.SettingDGrateWidth = DGrateWidth
        My.Settings.SettingDGrateLength = DGrateLength
        My.Settings.SettingDSx = DefaultSx
        My.Settings.SettingDSw = DefaultSw
        My.Settings.SettingDGutterWidth = DGutterWidth
        My.Settings.SettingDDepressed = DDepressed
        My.Settings.SettingDGutterNv = DGutterNv
        My.Settings.SettingDStrType = DStrType
        My.Settings.SettingDStrLen = DStrLen
        My.Settings.SettingDStrWid = DStrWid
        My.Settings.SettingAddKnownQs = AddKnownQs
        My.Settings.SettingUseInletCaptured = UseInletCaptured
        My.Settings.SettingSupressTc = SupressTc
        My.Settings.SettingMinTc = MinTc
        My.Settings.SettingRtnPd = RtnP
        My.Settings.SettingSuppressJLoss = SuppressJL
        My.Settings.NotifyCap = NotifyCap.IsChecked
        My.Settings.NotifySlope = NotifySlope.IsChecked
        My.Settings.NotifyVelocity = NotifyVD.IsChecked
        My.Settings.NotifySpread = NotifySpread.IsChecked
        My.Settings.SettingInletControl = ChkInletControl.IsChecked
        My.Settings.UseLargeCursor = ChkBigCursor.IsChecked
        My.Settings.AASHTO = RadAASHTO.IsChecked
        My.Settings.SuperCrit = ChkSuperCrit.IsChecked
        ' Settings are saved before Shutdown so all the values above persist for the next start.
        My.Settings.Save()
        Application.Current.Shutdown()

    End Sub

    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs) Handles MenuExit.Click
        ' The flag must be set before Close, because Close raises Closing, which reads it.
        ExitFromMenu = True
        Me.Close()
    End Sub
End Class
