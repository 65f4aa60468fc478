' Fills the hydrograph input tabs from the shared per-hydrograph arrays indexed by the current
' number HNo, and commits junction input. It also prompts for and writes the project and
' precipitation files. ChooseInputTab picks a tab and setup routine from HydType(HNo), and that
' routine copies stored values into the controls. The junction OK handler does the reverse: it
' writes names and selections back to the arrays, then recomputes, redraws, marks the project as
' needing a save and refreshes the form. SaveProjectDialog checks the INeedSaved flags, and each
' successful save clears its own flag.
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF
Imports System.Windows.Threading
Imports System
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Printing
Imports Microsoft.Win32
Imports System.Windows.Annotations
Imports System.IO.Packaging
Imports System.Windows.Resources
Imports System.Windows.Shapes
Partial Public Class MainWindow
    Inherits System.Windows.Window

    'Setups the Rational/Modified Input Form
    Sub SetupRatInput()
        'Show Hydrograph Number
        rathydno.Content = HNo.ToString

        'Setup Hydrograph Name Prefix
        Select Case HydNamePrefix(HNo)
            ' Out-of-range prefix codes fall to Case Else, which selects None and also resets the
            ' stored code to 0, so the data matches the form.
            Case 0
                RadRatNone.IsChecked = True
            Case 1
                RadRatPre.IsChecked = True
            Case 2
                RadRatPost.IsChecked = True
            Case Else
                RadRatNone.IsChecked = True
                HydNamePrefix(HNo) = 0
        End Select

        'Show Hydrograph Name (if any)
        If HydName(HNo) <> "" Then
            rathydname.Text = HydName(HNo)
        Else
            rathydname.Text = "<name>"
        End If

        'Show Runoff Area
        RatArLab.Content = "Runoff Area (" & UnitAcre & ") "
        ' "0.0##" keeps one to three decimals, e.g. 2.5 shows as "2.5" and 2.12345 as "2.123".
        ratda.Text = Format(AR(HNo), "0.0##")

        'Show Runoff CN
        RationalCoefficient.Text = Format(CN(HNo), "0.00")

        'Show Tc Computation Method & Times
        ratda.IsEnabled = True
        ' Both fields are re-enabled first, then locked again if any composite row has a positive
        ' value in both CompA and CompCN, so those values come from the composite entries rather
        ' than being typed here.
        RationalCoefficient.IsEnabled = True
        For X = 1 To MaxComposite
            If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then
                ratda.IsEnabled = False
                RationalCoefficient.IsEnabled = False
            End If
        Next X

        ' A TcMethod value other than these three leaves the combo box and Tc controls as they
        ' were.
        Select Case TcMethod(HNo)
            Case ""  'No Method Set, Default to User Tc
                rattcmethod.SelectedIndex = 0
                ratbuttc.IsEnabled = False
                rattc.IsEnabled = True
            Case "User"  'User Set Tc, But Can Be Adjusted
                rattcmethod.SelectedIndex = 0
                ratbuttc.IsEnabled = False
                rattc.IsEnabled = True
            Case "TR55"
                rattcmethod.SelectedIndex = 1
                ratbuttc.IsEnabled = True
                rattc.IsEnabled = False
        End Select
        rattc.Text = Format(Tc(HNo), "0")

        'Show Calculation Method and Parameters
        Select Case HydType(HNo)
            Case "Rational"
                ' The OK button and progress bar move to rows below the table area, which stays
                ' hidden for this method.
                Grid.SetRow(ratButOk, 12)
                Grid.SetRow(RatBar, 14)
                ratreclimb.IsEnabled = True
                ratasclimb.IsEnabled = True
                RatTableBorder.Visibility = Visibility.Hidden
                ratcalcmethod.SelectedIndex = 0

                ' A value of zero or less is replaced by 1.0 and written back to ALF, so the
                ' stored data changes even if the user never presses OK.
                If ALF(HNo) <= 0 Then
                    ALF(HNo) = 1.0
                End If
                ratasclimb.Text = Format(ALF(HNo), UnitFormat)
                xTc1.Visibility = Visibility.Visible

                If RLF(HNo) <= 0 Then
                    RLF(HNo) = 1.0
                End If
                ratreclimb.Text = Format(RLF(HNo), UnitFormat)
                xTc2.Visibility = Visibility.Visible

            Case "Mod Rational"
                ' The modified method moves the button and bar further down (rows 17 and 19) to
                ' make room for the visible table.
                Grid.SetRow(ratButOk, 17)
                Grid.SetRow(RatBar, 19)
                ratreclimb.IsEnabled = False
                ratasclimb.IsEnabled = False
                xTc1.Visibility = Visibility.Hidden
                xTc2.Visibility = Visibility.Hidden
                SetupRatModTable()
                RatTableBorder.Visibility = Visibility.Visible
                SetupRatModTable()
                ratcalcmethod.SelectedIndex = 1
        End Select

        'Start at Hydrograph Name
        rathydname.Focus()
    End Sub

    'Setup Junction Input Form
    Sub SetupJunctInput()
        'Show Hydrograph Number
        juncthydno.Content = HNo.ToString

        'Setup Hydrograph Name Prefix
        Select Case HydNamePrefix(HNo)
            ' Same prefix handling as the rational form: any code other than 0, 1 or 2 is stored
            ' back as 0.
            Case 0
                RadJunctNone.IsChecked = True
            Case 1
                RadJunctPre.IsChecked = True
            Case 2
                RadJunctPost.IsChecked = True
            Case Else
                RadJunctNone.IsChecked = True
                HydNamePrefix(HNo) = 0
        End Select

        'Show Hydrograph Name (if any)
        If HydName(HNo) <> "" Then
            Juncthydname.Text = HydName(HNo)
        Else
            Juncthydname.Text = "<name>"
        End If

        'Setup Hydrograph Listbox
        JunctList.Items.Clear()
        ' Only hydrographs numbered below HNo are listed, so a junction can draw only on earlier
        ' hydrographs.
        Dim juncttype As String = ""
        For X = 1 To HNo - 1
            Select Case HydName(X)
                Case "", "<name>"
                    juncttype = HydType(X)
                Case Else
                    juncttype = HydName(X)
                    ' The label uses the type when the name is blank or still the "<name>"
                    ' placeholder, and a nonzero prefix code is put before a real name.
                    If HydNamePrefix(X) > 0 Then juncttype = GetHydNamePrefix(HydNamePrefix(X)) & " " & juncttype
            End Select

            ' The "00" format gives labels like "05 - Pond". Because the number is part of the
            ' text, every label is unique, and the string added to SelectedItems matches exactly
            ' one item.
            JunctList.Items.Add(Format(X, "00") & " - " & juncttype)
            If ComboSel(HNo, X) = True Then
                JunctList.SelectedItems.Add(Format(X, "00") & " - " & juncttype)
            End If
        Next X
        'Start at Hydrograph Name
        Juncthydname.Focus()
    End Sub

    ''' <summary>
    ''' Commits the junction form. A blank name is rejected before any stored data is changed.
    ''' </summary>
    Private Sub junctButOk_Click(sender As Object, e As RoutedEventArgs) Handles junctButOk.Click
        'Check for Required Hydrograph Name
        If Juncthydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Juncthydname.Focus()
        Else
            'Update Hydrograph Prefix
            If RadJunctNone.IsChecked Then
                HydNamePrefix(HNo) = 0
            ElseIf RadJunctPre.IsChecked Then
                HydNamePrefix(HNo) = 1
            ElseIf RadJunctPost.IsChecked Then
                HydNamePrefix(HNo) = 2
            End If
            HydName(HNo) = Juncthydname.Text

            ' All selection flags for this junction are cleared first, so items the user
            ' deselected do not stay set from an earlier save.
            For X = 1 To MaxHyd
                ComboSel(HNo, X) = False
            Next X
            Dim stmp As String
            Y = 0
            For X = 0 To JunctList.SelectedItems.Count - 1
                stmp = JunctList.SelectedItems(X).ToString
                ' The number is read back from the label prefix, e.g. "05 - Pond" gives Left = "05
                ' " and Val = 5. Items at or above HNo are ignored, and once MaxSelections entries
                ' are accepted, further selections are skipped.
                If Val(Microsoft.VisualBasic.Left(stmp, 3)) < HNo And Y < MaxSelections Then
                    ComboSel(HNo, CInt(Val(Microsoft.VisualBasic.Left(stmp, 3)))) = True
                    Y += 1
                End If
            Next X

            ' With fewer than two accepted inflows, the name and prefix are already saved, but
            ' nothing is recomputed and the project is not flagged for saving.
            If Y < 2 Then
                MessageBox.Show("Must have at least two existing inflow hydrographs selected.", "Model Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            Else
                '******************************************************
                'Added Progress Bar -- 20171118
                '******************************************************
                Dim tmp As Double
                Dim tmpp As UpdateProgressBarDelegate
                JunctBar.Visibility = Visibility.Visible
                JunctBar.Minimum = 0.0
                JunctBar.Maximum = 100.0
                JunctBar.Value = 0.0
                tmp = 0.0
                ' The delegate sets the bar's Value through the dependency property, and it is
                ' called through the Dispatcher so each step can be rendered.
                tmpp = New UpdateProgressBarDelegate(AddressOf JunctBar.SetValue)
                ' Background priority lets the pending layout and render work run between steps.
                ' The bar coerces Value to Maximum, so the loop ends after about 500 steps of 0.2,
                ' once tmp reaches or passes 100.
                While JunctBar.Value <> JunctBar.Maximum
                    tmp += 0.2
                    Dispatcher.Invoke(tmpp, System.Windows.Threading.DispatcherPriority.Background, New Object() {ProgressBar.ValueProperty, tmp})
                End While
                JunctBar.Visibility = Visibility.Hidden
                '****************************************************

                AddHydrographs()
                ' The combined hydrograph is built first, and the center of mass, drawing, table,
                ' quick results and chart all use it, so this order must be kept.
                CalcCenterOfMass(HNo)

                '******************************************************
                'Added Draw Overlay -- 1200929
                '******************************************************
                DrawConnections()
                DrawPlanLabels(HNo)
                '******************************************************

                SetUpTableGrid()

                UpdateQuickResultsGrid(HNo)

                'Plot Hyd 
                PlotHyd()
                SetupChartList()

                ' The project is marked unsaved, and the form is then rebuilt so the list shows
                ' the saved selections.
                INeedSaved.ProjectFile = True

                SetupJunctInput()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the save prompts for the project file and the precipitation file. Each part runs
    ''' only when its INeedSaved flag is set.
    ''' </summary>
    Sub SaveProjectDialog()
        If INeedSaved.ProjectFile = True Then
            If HysFilename <> "" Then
                Msg = "Do you want to save changes to " & HysFilename & "?"
            Else
                Msg = "Do you want to save this project?"
            End If
            ' Answering No does nothing, and the precipitation check below still runs.
            Select Case MessageBox.Show(Msg, "VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question)
                Case MessageBoxResult.No
                Case MessageBoxResult.Yes
                    ' An unregistered copy shows the registration window instead of saving, and
                    ' the project flag stays set.
                    If Not Global.VeldaTix.My.Settings.IsReg Then
                        Dim rw As New Register
                        rw.ShowDialog()
                    Else
                        '*******************************************************
                        'If previous file exists, save without prompting for name and path (call SaveProjectFileNew),
                        '  else prompt for name and path (calls SaveDialog())
                        '*******************************************************
                        If HysFilename <> Nothing And HysFilePath <> Nothing Then   'Call The Save File Function
                            ' In VB, comparing a string with Nothing treats Nothing as "", so an
                            ' empty name or path goes to the save-as dialog instead of this direct
                            ' save.
                            SaveProjectFileNew()
                        Else
                            SaveDialog()
                        End If
                    End If
            End Select
        End If

        If INeedSaved.PrecipFile Then
            ' With AutoSavePrecip on, the precipitation file is written without asking, using
            ' whatever PrecipFilePath holds.
            If Not AutoSavePrecip Then
                Select Case MessageBox.Show("Save changes to " & PrecipFilename & " file?", "VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question)
                    Case MessageBoxResult.No
                        'No Operation Here (Move to Next Step)
                    Case MessageBoxResult.Yes
                        '*******************************************************
                        'If previous file exists, save without prompting for name and path (call SavePrecipFile),
                        '  else prompt for name and path (calls SavePrecipDialog())
                        '*******************************************************
                        If PrecipFilename <> Nothing And PrecipFilePath <> Nothing Then
                            SavePrecipFile()
                        Else
                            SavePrecipDialog()
                        End If
                End Select
            Else
                SavePrecipFile()
            End If
        End If
    End Sub

    'SAVE PRECIPITATION FUNCTIONS
    Sub SavePrecipDialog()
        ' Offers a save-as dialog for the precipitation data. The stored name and path change only
        ' when the user confirms.
        Dim dlg As New SaveFileDialog()
        dlg.DefaultExt = ".pcp"
        dlg.Filter = "Precipitation file (.pcp)|*.pcp"
        dlg.FileName = PrecipFilename

        Dim dg As Nullable(Of Boolean) = dlg.ShowDialog()

        Dim HysName As String

        ' ShowDialog returns a nullable Boolean. On Cancel the names stay unchanged, nothing is
        ' written and the precipitation flag stays set.
        If dg = True Then
            ' Precipitation File Save As....
            HysName = dlg.FileName
            ' PrecipFilename keeps only the file name for prompts, and PrecipFilePath keeps the
            ' full path used for writing.
            PrecipFilename = System.IO.Path.GetFileName(dlg.FileName)
            PrecipFilePath = dlg.FileName
            SavePrecipFile()
        End If
    End Sub
    ''' <summary>
    ''' Writes the storm data to PrecipFilePath as plain lines. The clean flag and the startup
    ''' setting are updated only if every write succeeds.
    ''' </summary>
    Sub SavePrecipFile()
        'Save A New Precip File
        Dim FilePointer As Integer = 0
        Try
            ' FreeFile returns an unused file number for the legacy VB file functions used here.
            FilePointer = FreeFile()
            FileOpen(FilePointer, PrecipFilePath, OpenMode.Output)

            ' The first line holds the storm count, e.g. "6-VeldaTix Precipitation File".
            ' The file then holds the unit flag, and for each storm its name, duration, active
            ' flag and Idf pairs. That makes 2 + NoStorms * (3 + 2 * Idf) lines, e.g. 116 for 6
            ' storms and Idf = 8.
            PrintLine(FilePointer, CStr(NoStorms) & "-VeldaTix Precipitation File")

            ' The unit flag comes right after the header, before any storm blocks.
            PrintLine(FilePointer, GoMetric)

            For Y = 1 To NoStorms
                PrintLine(FilePointer, DistName(Y))
                PrintLine(FilePointer, StmDur(Y))
                PrintLine(FilePointer, ActiveStorm(Y))
                For X = 1 To Idf
                    PrintLine(FilePointer, ActiveP(X))
                    ' WriteLine, unlike PrintLine, writes the value in the delimited VB data
                    ' format.
                    WriteLine(FilePointer, Precip(Y, X))
                Next X
            Next Y
            FileClose(FilePointer)

            ' The flag is cleared only after the file is closed without error. An exception skips
            ' this step and the settings update, and only its message is shown.
            INeedSaved.PrecipFile = False

            ' Save Precip File Path to the settings for use at Startup
            Global.VeldaTix.My.Settings.PrecipFilePathSetting = PrecipFilePath
        Catch exc As Exception
            MsgBox(exc.Message)
        Finally
            ' The Finally block runs on both paths, so the file number is released even when a
            ' write throws.
            FileClose(FilePointer)  ' make sure file is closed
        End Try
    End Sub

    ''' <summary>
    ''' Selects the tab for the current hydrograph's type and runs that tab's setup routine. An
    ''' empty or unrecognized type shows the New tab instead.
    ''' </summary>
    Sub ChooseInputTab()
        Select Case HydType(HNo)
            Case "NRCS Runoff"
                TabSCS.IsSelected = True
                SetupSCSInput()
                scshydname.Focus()
            Case "Rational", "Mod Rational"
                TabRat.IsSelected = True
                SetupRatInput()
                rathydname.Focus()
                ' The tooltip warns only when Dur is above 1, and it is cleared otherwise so an
                ' earlier warning does not remain.
                If Dur > 1 Then
                    ratButOk.ToolTip = "1-Minute Time Interval Recommended!" & vbCr & "Please Check Settings"
                Else
                    ratButOk.ToolTip = Nothing
                End If
            Case "Malcom"
                TabMalcom.IsSelected = True
                SetupMalcomInput()
                malcomhydname.Focus()
            Case "Manual"
                TabManual.IsSelected = True
                SetupManualInput()
                manualhydname.Focus()
            Case "Junction"
                TabJunct.IsSelected = True
                SetupJunctInput()
                Juncthydname.Focus()
            Case "Reach"
                TabReach.IsSelected = True
                SetupReachInput()
                reachhydname.Focus()

            ' Both diversion types share one tab and one setup routine.
            Case "Diversion1", "Diversion2"
                TabDivert.IsSelected = True
                SetupDivertInput()
                divert1hydname.Focus()

            Case "Pond Route"
                TabRoute.IsSelected = True
                SetupPondRouteInput()
                routehydname.Focus()

            Case Else
                TabNew.IsSelected = True
                newhydno.Content = Format(HNo, "0")
        End Select

        ' The status line shows the type, or "New" when no type is set yet, e.g. "Hyd. No. = 4 -
        ' Junction".
        If HydType(HNo) <> "" Then
            HydroNo.Text = "Hyd. No. = " & HNo & " - " & HydType(HNo)
        Else
            HydroNo.Text = "Hyd. No. = " & HNo & " - New"
        End If

        ' The quick results are refreshed for the selected hydrograph whichever tab was chosen.
        UpdateQuickResultsGrid(HNo)

    End Sub

    'Setup New Reach Input Screen
    Sub SetupReachInput()
        'Show Hydrograph Number
        reachhydno.Content = HNo.ToString

        'Setup Hydrograph Name Prefix
        Select Case HydNamePrefix(HNo)
            ' As in the other forms, an invalid prefix code is reset to 0 in the stored data.
            Case 0
                RadReachNone.IsChecked = True
            Case 1
                RadReachPre.IsChecked = True
            Case 2
                RadReachPost.IsChecked = True
            Case Else
                RadReachNone.IsChecked = True
                HydNamePrefix(HNo) = 0
        End Select

        'Show Hydrograph Name (if any)
        If HydName(HNo) <> Nothing Then
            reachhydname.Text = HydName(HNo)
        Else
            reachhydname.Text = "<name>"
        End If

        'Refresh Combobox & Setup Selection
        Dim reachtype As String = ""
        ' Inflow choices are hydrographs 1 to HNo-1. Here the labels use "##0", so there is no
        ' leading zero as in the junction list.
        InflowHyd.Items.Clear()
        Dim tmp As String
        For X = 1 To HNo - 1
            tmp = HydName(X)
            Select Case tmp
                Case "", "<name>"
                    reachtype = HydType(X)
                Case Else
                    reachtype = HydName(X)
                    If HydNamePrefix(X) > 0 Then reachtype = GetHydNamePrefix(HydNamePrefix(X)) & " " & reachtype
            End Select
            InflowHyd.Items.Add(Format(X, "##0") & " - " & reachtype)
            ' A stored inflow of 0 becomes 1, and the combo index is that number minus one, e.g.
            ' InflowA = 3 selects "3 - ...". The index is set on every pass, so it becomes valid
            ' once enough items have been added.
            If InflowA(HNo) = 0 Then InflowA(HNo) = 1
            InflowHyd.SelectedIndex = InflowA(HNo) - 1 'Set to Old Selected Value
        Next

        ' A blank routing method is saved as Modified Att-Kin, which the method block below then
        ' applies.
        If ReachMethod(HNo) = "" Then
            ReachMethod(HNo) = "Modified Att-Kin"
        End If

        'Start Reach Type Settings
        Select Case ReachType(HNo)
            ' Each section type enables only the inputs it uses. An unrecognized ReachType leaves
            ' the controls in their previous state.
            Case "", "Trapezoidal"  'Defaults to Trapezoidal 
                ReachSecType.SelectedIndex = 0
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachSSl.IsEnabled = True
                reachMxD.IsEnabled = True
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = True
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
            Case "Rectangular"
                ReachSecType.SelectedIndex = 1
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachSSl.Text = "0.00"
                reachSSl.IsEnabled = False
                reachMxD.IsEnabled = True
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = True
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
            Case "Triangular"
                ReachSecType.SelectedIndex = 2
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachSSl.IsEnabled = True
                reachMxD.IsEnabled = False
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = False
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
            Case "Circular"
                ReachSecType.SelectedIndex = 3
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                ' The circular case blanks these two texts and relabels the width as pipe
                ' diameter. The parameter lines below then refill both texts from Cv and AR.
                reachSSl.Text = ""
                reachSSl.IsEnabled = False
                reachMxD.Text = ""
                reachMxD.IsEnabled = False
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = True
                bottomwidth.Content = "Pipe Dia. (" & UnitFeet & ") "
            Case "Known x/m"
                ReachSecType.SelectedIndex = 4
                reachcx.IsEnabled = True
                reachcm.IsEnabled = True
                reachSl.IsEnabled = False
                reachn.IsEnabled = False
                reachBWid.IsEnabled = False
                reachSSl.IsEnabled = False
                reachMxD.IsEnabled = False
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
        End Select
        'End Reach Type Settings

        'Start Reach Method Settings
        Select Case ReachMethod(HNo)
            ' This block runs after the section block and can override it, e.g. Triangular with
            ' Modified Att-Kin ends with the max depth field and x/m fields enabled. A method
            ' other than these two changes nothing here.
            Case "Modified Att-Kin"
                ReachRouteMethod.SelectedIndex = 0
                reachcx.IsEnabled = True
                reachcm.IsEnabled = True
                reachMxD.IsEnabled = True
            Case "Muskingum-Cunge"
                ReachRouteMethod.SelectedIndex = 1
                reachcx.IsEnabled = False
                reachcm.IsEnabled = False
                reachMxD.IsEnabled = False
        End Select
        'End Reach Method Settings

        'Start Reach Parameters Settings
        reachLn.Text = Format(Cl(HNo), "0")
        reachSl.Text = Format(BS(HNo), UnitFormat)
        ' When ReachNv is zero or less, the text box keeps whatever it last showed.
        If ReachNv(HNo) > 0 Then
            reachn.Text = Format(ReachNv(HNo), "0.000")
        End If
        RLenLab.Content = "Reach Length (" & UnitFeet & ") "
        reachBWid.Text = Format(Hyl(HNo), UnitFormat)
        reachSSl.Text = Format(Cv(HNo), UnitFormat)
        reachmaxd.Content = "Max. Depth (" & UnitFeet & ") "

        ' The max depth field is filled from AR, the same array the rational form shows in its
        ' area box.
        reachMxD.Text = Format(AR(HNo), UnitFormat)
        reachcx.Text = Format(ReachX(HNo), "0.000")
        reachcm.Text = Format(ReachM(HNo), "0.000")
        'End Reach Parameters Settings

        reachhydname.Focus()

    End Sub

End Class
