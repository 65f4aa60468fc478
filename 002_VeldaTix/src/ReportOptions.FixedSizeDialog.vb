' Collects report choices from a fixed-size options window into the shared Report settings, then
' opens a CustomStormDialog modally. The constructor sizes and places the window. Loaded sets
' which controls start enabled and which return-period boxes are ticked, and Activated fills the
' hydrograph range from HydSelections. Click handlers keep each dependent control enabled only
' while its parent checkbox is ticked. Generate reads everything back and clamps the Q limit and
' print interval before the dialog opens.
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class ReportOptionsWindow

    Public Sub New()
        InitializeComponent()
        Dim ScreenHgt As Double = SystemParameters.WorkArea.Height
        Dim ScreenWid As Double = SystemParameters.WorkArea.Width
        Width = 390
        Height = 495
        ' The window is centred across the work area and placed 40 percent of the spare height
        ' down; on a 1920 by 1040 work area Left is (1920 - 390) * 0.5 = 765 and Top is (1040 -
        ' 495) * 0.4 = 218.
        Left = (ScreenWid - Width) * 0.5
        Top = (ScreenHgt - Height) * 0.4
        ' When the work area is smaller than the window the offsets go negative, for example (400
        ' - 495) * 0.4 = -38, so they are pulled back to 5.
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        ' Hiding rather than closing keeps this window instance usable, because a closed WPF
        ' window cannot be shown again.
        Hide()
    End Sub

    Private Sub BtnGenerate_Click(sender As Object, e As RoutedEventArgs) Handles BtnGenerate.Click
        ' IsChecked is a nullable Boolean and .Value throws when it is Nothing, so each box read
        ' here must hold True or False.
        Report.BasinModel = ChkBasinModel.IsChecked.Value
        Report.RtnPdRecap = ChkRecap.IsChecked.Value
        Report.HydSummary = ChkSummary.IsChecked.Value
        Report.HydReports = ChkHydro.IsChecked.Value
        ' Val reads only the leading number of the text, so a blank box gives 0 and "12abc" gives
        ' 12; CInt then rounds any fraction.
        Report.HydRepStartHyd = CInt(Val(BeginHyd.Text))
        Report.HydRepEndHyd = CInt(Val(EndHyd.Text))
        Report.Graphic = ChkGraphic.IsChecked.Value
        Report.Numeric = ChkNumeric.IsChecked.Value
        Report.QGThan = CSng(Val(LimitQs.Text))
        ' A negative limit, or one of 100 or more, is replaced by 1, so 150 becomes 1 while 99.5
        ' is kept.
        If Report.QGThan < 0 Or Report.QGThan >= 100 Then Report.QGThan = 1
        Report.PrintInt = CInt(Val(PrintInterval.Text))
        ' Intervals of 1 or less, including a blank box that Val reads as 0, are stored as 1.
        If Report.PrintInt <= 1 Then Report.PrintInt = 1
        Report.TcWorkSheets = ChkTcWork.IsChecked.Value
        Report.CustomStorm = ChkStorms.IsChecked.Value
        Report.PondReport = ChkPonds.IsChecked.Value
        Report.IDF = ChkRain.IsChecked.Value
        Report.Precipitation = ChkRain.IsChecked.Value
        Report.PageNos = ChkPgNos.IsChecked.Value
        Report.StartPgNo = CInt(Val(BeginPage.Text))
        ' Slots 1 to 8 take the 1, 2, 3, 5, 10, 25, 50 and 100 year boxes in that order, matching
        ' the ActiveP slots used in Loaded.
        Report.Frequencies(1) = Freq1yr.IsChecked.Value
        Report.Frequencies(2) = Freq2yr.IsChecked.Value
        Report.Frequencies(3) = Freq3yr.IsChecked.Value
        Report.Frequencies(4) = Freq5yr.IsChecked.Value
        Report.Frequencies(5) = Freq10yr.IsChecked.Value
        Report.Frequencies(6) = Freq25yr.IsChecked.Value
        Report.Frequencies(7) = Freq50yr.IsChecked.Value
        Report.Frequencies(8) = Freq100yr.IsChecked.Value
        ' Every Report field is set before this dialog opens, and ShowDialog blocks this handler
        ' until the dialog closes.
        Dim Progress As CustomStormDialog = New CustomStormDialog
        Progress.ShowDialog()
    End Sub

    Private Sub ChkHydro_Click(sender As Object, e As RoutedEventArgs) Handles ChkHydro.Click
        ChkGraphic.IsEnabled = ChkHydro.IsChecked.Value
        ChkNumeric.IsEnabled = ChkHydro.IsChecked.Value
        ChkTcWork.IsEnabled = ChkHydro.IsChecked.Value
        ChkStorms.IsEnabled = ChkHydro.IsChecked.Value
        ChkPonds.IsEnabled = ChkHydro.IsChecked.Value
        BtnAll.IsEnabled = ChkHydro.IsChecked.Value
        BeginHyd.IsEnabled = ChkHydro.IsChecked.Value
        EndHyd.IsEnabled = ChkHydro.IsChecked.Value
        ' The limit and interval boxes need both the hydrograph and numeric options, so re-ticking
        ' hydrographs restores them only if numeric is still ticked.
        If ChkHydro.IsChecked Then
            If ChkNumeric.IsChecked And ChkNumeric.IsEnabled Then
                LimitQs.IsEnabled = True
                PrintInterval.IsEnabled = True
            Else
                LimitQs.IsEnabled = False
                PrintInterval.IsEnabled = False
            End If
        Else
            LimitQs.IsEnabled = False
            PrintInterval.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' This runs on every activation, so the range boxes are refilled from HydSelections each time
    ''' the window regains focus.
    ''' </summary>
    Private Sub ReportOptions_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Begin takes the first selection and End the last positive one in 1 to MaxSelections;
        ' selections 3, 0, 7, 0 give 3 to 7, and a non-positive first selection leaves BeginHyd as
        ' it was.
        If HydSelections(1) > 0 Then
            BeginHyd.Text = HydSelections(1).ToString
        End If
        For X = 1 To MaxSelections
            If HydSelections(X) > 0 Then
                EndHyd.Text = HydSelections(X).ToString
            End If
        Next
        If Val(EndHyd.Text) <= 0 Then EndHyd.Text = MaxHyd.ToString
        Title = "Report Options"
        If ProjTitle <> "" Then Title += " - " + ProjTitle
    End Sub

    Private Sub ReportOptions_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ChkTcWork.IsEnabled = ChkHydro.IsChecked.Value
        ChkStorms.IsEnabled = ChkHydro.IsChecked.Value
        ChkPonds.IsEnabled = ChkHydro.IsChecked.Value
        ChkGraphic.IsEnabled = ChkHydro.IsChecked.Value
        ChkNumeric.IsEnabled = ChkHydro.IsChecked.Value
        BtnAll.IsEnabled = ChkHydro.IsChecked.Value
        BeginHyd.IsEnabled = ChkHydro.IsChecked.Value
        EndHyd.IsEnabled = ChkHydro.IsChecked.Value
        ' At load these follow the numeric box alone, whereas ChkHydro_Click also requires
        ' hydrographs to be ticked.
        LimitQs.IsEnabled = ChkNumeric.IsChecked.Value
        PrintInterval.IsEnabled = ChkNumeric.IsChecked.Value
        BeginPage.IsEnabled = ChkPgNos.IsChecked.Value
        ' A period whose ActiveP slot is False starts unticked and disabled.
        Freq1yr.IsEnabled = ActiveP(1)
        Freq2yr.IsEnabled = ActiveP(2)
        Freq3yr.IsEnabled = ActiveP(3)
        Freq5yr.IsEnabled = ActiveP(4)
        Freq10yr.IsEnabled = ActiveP(5)
        Freq25yr.IsEnabled = ActiveP(6)
        Freq50yr.IsEnabled = ActiveP(7)
        Freq100yr.IsEnabled = ActiveP(8)
        Freq1yr.IsChecked = ActiveP(1)
        Freq2yr.IsChecked = ActiveP(2)
        Freq3yr.IsChecked = ActiveP(3)
        Freq5yr.IsChecked = ActiveP(4)
        Freq10yr.IsChecked = ActiveP(5)
        Freq25yr.IsChecked = ActiveP(6)
        Freq50yr.IsChecked = ActiveP(7)
        Freq100yr.IsChecked = ActiveP(8)
    End Sub

    Private Sub ChkPgNos_Click(sender As Object, e As RoutedEventArgs) Handles ChkPgNos.Click
        BeginPage.IsEnabled = ChkPgNos.IsChecked.Value
    End Sub

    Private Sub EndHyd_GotFocus(sender As Object, e As RoutedEventArgs) Handles EndHyd.GotFocus
        ' sender is late-bound here, so the call expects the focused control to be a TextBox;
        ' selecting all lets typing replace the old value.
        sender.SelectAll()
    End Sub

    Private Sub BeginHyd_GotFocus(sender As Object, e As RoutedEventArgs) Handles BeginHyd.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub LimitQs_GotFocus(sender As Object, e As RoutedEventArgs) Handles LimitQs.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub PrintInterval_GotFocus(sender As Object, e As RoutedEventArgs) Handles PrintInterval.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub BeginPage_GotFocus(sender As Object, e As RoutedEventArgs) Handles BeginPage.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub ChkNumeric_Click(sender As Object, e As RoutedEventArgs) Handles ChkNumeric.Click
        LimitQs.IsEnabled = ChkNumeric.IsChecked.Value
        PrintInterval.IsEnabled = ChkNumeric.IsChecked.Value
    End Sub

    Private Sub BtnAll_Click(sender As Object, e As RoutedEventArgs) Handles BtnAll.Click
        BeginHyd.Text = "1"
        ' End becomes the highest index with a non-empty HydType, so types at 2 and 5 give a range
        ' of 1 to 5; with none, a blank or zero end becomes 1.
        For X = 1 To MaxHyd
            If HydType(X) <> "" Then EndHyd.Text = X.ToString
        Next
        If Val(EndHyd.Text) <= 0 Then EndHyd.Text = "1"
    End Sub
End Class
