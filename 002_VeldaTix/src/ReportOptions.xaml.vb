' Collects report choices into the shared Report settings and opens a PondReportWindow modally.
' The constructor centres the window at its layout size, and Loaded sets which controls start
' enabled. The first activation after each show fills the hydrograph range, the last three
' return-period labels and the return-period boxes. OptionsInitialised links these steps:
' IsVisibleChanged clears it when the window hides and Activated sets it, so later activations
' leave the user's edits alone.
Imports System.Windows

Public Class ReportOptionsWindow

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim AppHeight As Double = SystemParameters.WorkArea.Height
        Dim AppWidth As Double = SystemParameters.WorkArea.Width
        ' Width and Height are whatever the layout set in InitializeComponent; a 400-wide window
        ' on a 1920-wide work area gets Left = (1920 - 400) / 2 = 760. Negative results on a small
        ' work area are pulled back to 5.
        Me.Left = (AppWidth - Me.Width) / 2
        Me.Top = (AppHeight - Me.Height) * 0.4
        If Me.Top < 0 Then Me.Top = 5
        If Me.Left < 0 Then Me.Left = 5


    End Sub

    Private OptionsInitialised As Boolean = False

    Private Sub ReportOptions_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        ' Cancel only hides the window, so this is where the flag is cleared, and the next Show
        ' refills the boxes from HydSelections and ActiveP.
        If Not Me.IsVisible Then OptionsInitialised = False
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        Me.Hide()
    End Sub

    Private Sub BtnGenerate_Click(sender As Object, e As RoutedEventArgs) Handles BtnGenerate.Click

        Report.BasinModel = ChkBasinModel.IsChecked
        Report.RtnPdRecap = ChkRecap.IsChecked
        Report.HydSummary = ChkSummary.IsChecked
        Report.HydReports = ChkHydro.IsChecked
        ' Val takes only the leading number of each box, so a blank start or end hydrograph is
        ' read as 0.
        Report.HydRepStartHyd = Val(BeginHyd.Text)
        Report.HydRepEndHyd = Val(EndHyd.Text)
        Report.Graphic = ChkGraphic.IsChecked
        Report.Numeric = ChkNumeric.IsChecked
        Report.QGThan = Val(LimitQs.Text)
        ' A limit below 0, or of 100 and above, falls back to 1; 150 becomes 1 and 99.5 is kept.
        If Report.QGThan < 0 Or Report.QGThan >= 100 Then Report.QGThan = 1
        Report.PrintInt = Val(PrintInterval.Text)
        ' Print intervals of 1 or less, including a blank box, become 1.
        If Report.PrintInt <= 1 Then Report.PrintInt = 1
        Report.TcWorkSheets = ChkTcWork.IsChecked
        Report.CustomStorm = ChkStorms.IsChecked
        Report.PondReport = ChkPonds.IsChecked
        MyOrigin = ""
        ' The single ChkRain box drives both the IDF and precipitation flags.
        Report.IDF = ChkRain.IsChecked
        Report.Precipitation = ChkRain.IsChecked
        Report.PageNos = ChkPgNos.IsChecked
        Report.StartPgNo = Val(BeginPage.Text)
        ' The prefix and contents choices are read even while they are disabled; ChkPgNos_Click
        ' unticks ChkContents when page numbers are switched off.
        Report.Prefix = Prefix.Text
        Report.TableOfContents = ChkContents.IsChecked
        ' Slots 1 to 8 follow the checkbox order. The labels for slots 6 to 8 are set at
        ' activation from IDFIndex6 to IDFIndex8.
        Report.Frequencies(1) = Freq1yr.IsChecked
        Report.Frequencies(2) = Freq2yr.IsChecked
        Report.Frequencies(3) = Freq3yr.IsChecked
        Report.Frequencies(4) = Freq5yr.IsChecked
        Report.Frequencies(5) = Freq10yr.IsChecked
        Report.Frequencies(6) = Freq25yr.IsChecked
        Report.Frequencies(7) = Freq50yr.IsChecked
        Report.Frequencies(8) = Freq100yr.IsChecked
        ' When this modal window closes, Activated fires again, but the guard leaves the boxes
        ' untouched.
        Dim ReportProgressWin As New PondReportWindow
        ReportProgressWin.ShowDialog()

    End Sub

    Private Sub ChkHydro_Click(sender As Object, e As RoutedEventArgs) Handles ChkHydro.Click

        ChkGraphic.IsEnabled = ChkHydro.IsChecked
        ChkNumeric.IsEnabled = ChkHydro.IsChecked
        ChkTcWork.IsEnabled = ChkHydro.IsChecked
        ChkStorms.IsEnabled = ChkHydro.IsChecked
        ChkPonds.IsEnabled = ChkHydro.IsChecked
        BtnAll.IsEnabled = ChkHydro.IsChecked
        BeginHyd.IsEnabled = ChkHydro.IsChecked
        EndHyd.IsEnabled = ChkHydro.IsChecked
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
    ''' Activated fires every time the window regains focus, including after the report dialog
    ''' closes, so the boxes are filled only on the first activation after the window is shown.
    ''' </summary>
    Private Sub ReportOptions_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        ' The steps below reset every return-period box from ActiveP, so skipping them also keeps
        ' any box the user unticked before generating a report.
        If OptionsInitialised Then Return
        OptionsInitialised = True

        ' The range runs from the first selection to the last positive one; selections 3, 0, 7, 0
        ' give 3 to 7, and if no end is positive the end falls back to MaxHyd.
        If HydSelections(1) > 0 Then BeginHyd.Text = HydSelections(1).ToString
        For X = 1 To MaxSelections
            If HydSelections(X) > 0 Then EndHyd.Text = HydSelections(X).ToString
        Next
        If Val(EndHyd.Text) <= 0 Then EndHyd.Text = MaxHyd.ToString
        Title = "Report Options"
        If ProjTitle <> "" Then Title = Title & " - " & ProjTitle
        ' An IDFIndex6 of 25 makes this label read "25 Yr".
        Freq25yr.Content = IDFIndex6.ToString & " Yr"
        Freq50yr.Content = IDFIndex7.ToString & " Yr"
        Freq100yr.Content = IDFIndex8.ToString & " Yr"
        ' A period whose ActiveP slot is False starts unticked and disabled, so its
        ' Report.Frequencies slot is read as False.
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

    Private Sub ReportOptions_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ChkTcWork.IsEnabled = ChkHydro.IsChecked
        ChkStorms.IsEnabled = ChkHydro.IsChecked
        ChkPonds.IsEnabled = ChkHydro.IsChecked
        ChkGraphic.IsEnabled = ChkHydro.IsChecked
        ChkNumeric.IsEnabled = ChkHydro.IsChecked
        BtnAll.IsEnabled = ChkHydro.IsChecked
        BeginHyd.IsEnabled = ChkHydro.IsChecked
        EndHyd.IsEnabled = ChkHydro.IsChecked
        ' At load these follow the numeric box alone, while ChkHydro_Click also requires
        ' hydrographs to be ticked.
        LimitQs.IsEnabled = ChkNumeric.IsChecked
        PrintInterval.IsEnabled = ChkNumeric.IsChecked
        BeginPage.IsEnabled = ChkPgNos.IsChecked
        Prefix.IsEnabled = ChkPgNos.IsChecked
        ChkContents.IsEnabled = ChkPgNos.IsChecked

    End Sub


    Private Sub ChkPgNos_Click(sender As Object, e As RoutedEventArgs) Handles ChkPgNos.Click

        BeginPage.IsEnabled = ChkPgNos.IsChecked
        Prefix.IsEnabled = ChkPgNos.IsChecked
        ChkContents.IsEnabled = ChkPgNos.IsChecked
        ' Switching page numbers off here also unticks the contents box, so no table of contents
        ' is requested without page numbers.
        If ChkContents.IsEnabled = False Then ChkContents.IsChecked = False

    End Sub

    Private Sub EndHyd_GotFocus(sender As Object, e As RoutedEventArgs) Handles EndHyd.GotFocus

        ' sender is late-bound, so this expects a TextBox; selecting its text lets typing replace
        ' the old value.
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

    Private Sub Prefix_GotFocus(sender As Object, e As RoutedEventArgs) Handles Prefix.GotFocus

        sender.SelectAll()

    End Sub

    Private Sub ChkNumeric_Click(sender As Object, e As RoutedEventArgs) Handles ChkNumeric.Click

        LimitQs.IsEnabled = ChkNumeric.IsChecked
        PrintInterval.IsEnabled = ChkNumeric.IsChecked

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
