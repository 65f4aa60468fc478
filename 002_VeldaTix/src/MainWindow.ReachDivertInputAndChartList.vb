' Shows the input tab that matches the stored type of the current hydrograph HNo, fills the reach
' and diversion forms from per-hydrograph arrays indexed by number, and builds and answers the
' chart list. ChartList_SelectionChanged reads hydrograph numbers back from the first three
' characters of the selected items, sets HNo, plots, and then calls ChooseInputTab, which
' dispatches to the matching Setup routine and refreshes the quick results. SetupChartList writes
' every item with that leading number, and SelectChartListItem and the selection handler parse it,
' so the item format and these parsers must change together. The Year option handlers pick a table
' index and rebuild the table grid, and SaveProjectDialog offers to save when the project is
' marked as changed.
Imports System.Windows
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports C1.WPF.C1Chart
Imports C1.WPF
Imports System.Windows.Threading
Imports RibbonControlsLibrary
Imports Microsoft.Win32
Imports System.Windows.Controls
Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Prompts only when INeedSaved.ProjectFile is set, naming the file if one is known. On Yes, an
    ''' unregistered copy opens the Register window instead of saving. A registered copy saves in
    ''' place when both name and path are set, and otherwise falls back to the save dialog. No
    ''' returns without saving.
    ''' </summary>
    Public Sub SaveProjectDialog()
        If INeedSaved.ProjectFile Then
            If HysFilename <> "" Then
                Msg = "Do you want to save changes to " & HysFilename & "?"
            Else
                Msg = "Do you want to save this project?"
            End If

            Dim result = System.Windows.MessageBox.Show(Msg, "VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question)
            Select Case result
                Case MessageBoxResult.No

                Case MessageBoxResult.Yes
                    If My.Settings.IsReg = False Then

                        Dim newWindow As New Register()
                        newWindow.ShowDialog()
                    Else

                        ' Both values are compared even if the first is empty, because And does
                        ' not short-circuit. Either one being empty sends the user to the save
                        ' dialog.
                        If (HysFilename <> Nothing) And (HysFilePath <> Nothing) Then
                            SaveProjectFileNew()
                        Else
                            SaveDialog()
                        End If
                    End If
                Case Else


            End Select
        End If
    End Sub
    ''' <summary>
    ''' Chooses the tab from HydType(HNo). Diversion1 and Diversion2 share one tab. Empty or unknown
    ''' types show the New tab with the number. The header text and quick results grid are updated
    ''' after every branch.
    ''' </summary>
    Public Sub ChooseInputTab()
        Select Case HydType(HNo)
            Case "SCS Runoff"
                TabSCS.IsSelected = True
                Call SetupSCSInput()
                scshydname.Focus()
            Case "Rational", "Mod Rational"
                TabRat.IsSelected = True
                Call SetupRatInput()
                rathydname.Focus()
                ' With Dur above 1, for example 5, the OK button's tooltip suggests a 1-minute
                ' interval. At 1 or below the tooltip is cleared.
                If Dur > 1 Then
                    ratButOk.ToolTip = "1-Minute Time Interval Recommended!" & vbCr & "Please Check Settings"
                Else
                    ratButOk.ToolTip = Nothing
                End If
            Case "Manual"
                TabManual.IsSelected = True
                Call SetupManualInput()
                manualhydname.Focus()
            Case "Junction"
                TabJunct.IsSelected = True
                Call SetupJunctInput()
                Juncthydname.Focus()
            Case "Reach"
                TabReach.IsSelected = True
                Call SetupReachInput()
                reachhydname.Focus()

            Case "Diversion1", "Diversion2"
                TabDivert.IsSelected = True
                Call SetupDivertInput()
                divert1hydname.Focus()
            Case "Pond Route"
                TabRoute.IsSelected = True
                Call SetupPondRouteInput()
                routehydname.Focus()
            Case Else
                TabNew.IsSelected = True
                newhydno.Content = Format(HNo, "0")
        End Select


        If HydType(HNo) <> "" Then
            HydroNo.Text = "Hyd. No. = " & HNo & " - " & HydType(HNo)
        Else
            HydroNo.Text = "Hyd. No. = " & HNo & " - New"
        End If

        Call UpdateQuickResultsGrid(HNo)

    End Sub
    ''' <summary>
    ''' Copies the stored values at HNo into the reach form: Cl to length, BS to slope, CN to
    ''' reachn, Hyl to bottom width, Cv to side slope, AR to max depth, and ReachX and ReachM to cx
    ''' and cm.
    ''' </summary>
    Public Sub SetupReachInput()
        reachhydno.Content = HNo.ToString
        If HydName(HNo) <> Nothing Then
            reachhydname.Text = HydName(HNo)
        Else
            reachhydname.Text = "<name>"
        End If

        Dim ListHydName As String = ""
        ' Setup inflow combo
        InflowHyd.Items.Clear()
        ' Only hydrographs numbered below HNo are offered as inflow, and item index X-1 stands for
        ' hydrograph X. With HNo = 4 the items are 1 to 3, and InflowA(4) = 2 selects index 1.
        ' With HNo = 1 the loop does not run, so the combo stays empty and InflowA is left as it
        ' is.
        For X = 1 To HNo - 1

            Select Case HydName(X)
                Case "", "<name>"
                    ListHydName = HydType(X)
                Case Else
                    ListHydName = HydName(X)
            End Select

            InflowHyd.Items.Add(Format(X, "##0") & " - " & ListHydName)
            ' A zero InflowA counts as unset and is stored back as 1. This runs on every pass, but
            ' the final selection is the same.
            If InflowA(HNo) = 0 Then InflowA(HNo) = 1
            InflowHyd.SelectedIndex = InflowA(HNo) - 1
        Next


        ' The default method is written into the array, so it persists with the project data.
        If ReachMethod(HNo) = "" Then ReachMethod(HNo) = "Modified Att-Kin"

        ' The section type decides which fields are editable, and an empty type is treated as
        ' trapezoidal. Texts set in these branches, such as "0.00" or blanks, are replaced further
        ' down by the formatted stored values, so only the enabled states remain.
        Select Case ReachType(HNo)
            Case "", "Trapezoidal"
                ReachSecType.SelectedIndex = 0
                reachcx.IsEnabled = False : reachcm.IsEnabled = False
                reachSSl.IsEnabled = True
                reachMxD.IsEnabled = True
                reachSl.IsEnabled = True
                reachn.IsEnabled = True
                reachBWid.IsEnabled = True
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
            Case "Rectangular"
                ReachSecType.SelectedIndex = 1
                reachcx.IsEnabled = False : reachcm.IsEnabled = False
                reachSSl.Text = "0.00" : reachSSl.IsEnabled = False
                reachMxD.IsEnabled = True
                reachSl.IsEnabled = True : reachn.IsEnabled = True : reachBWid.IsEnabled = True
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
            Case "Triangular"
                ReachSecType.SelectedIndex = 2
                reachcx.IsEnabled = False : reachcm.IsEnabled = False
                reachSSl.IsEnabled = True
                reachMxD.IsEnabled = False
                reachSl.IsEnabled = True : reachn.IsEnabled = True : reachBWid.IsEnabled = False

                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
            Case "Circular"
                ReachSecType.SelectedIndex = 3
                reachcx.IsEnabled = False : reachcm.IsEnabled = False
                reachSSl.Text = "" : reachSSl.IsEnabled = False
                reachMxD.Text = "" : reachMxD.IsEnabled = False
                reachSl.IsEnabled = True : reachn.IsEnabled = True : reachBWid.IsEnabled = True
                bottomwidth.Content = "Pipe Dia. (" & UnitFeet & ") "
            Case "Known x/m"
                ReachSecType.SelectedIndex = 4
                reachcx.IsEnabled = True : reachcm.IsEnabled = True
                reachSl.IsEnabled = False : reachn.IsEnabled = False : reachBWid.IsEnabled = False : reachSSl.IsEnabled = False : reachMxD.IsEnabled = False
                bottomwidth.Content = "Bottom Width (" & UnitFeet & ") "
        End Select

        ' Runs after the section block, so its enabled states for cx, cm and max depth win.
        ' Modified Att-Kin enables all three even for section types above that disabled them.
        Select Case ReachMethod(HNo)
            Case "Modified Att-Kin"
                ReachRouteMethod.SelectedIndex = 0
                reachcx.IsEnabled = True : reachcm.IsEnabled = True : reachMxD.IsEnabled = True
            Case "Muskingum-Cunge"
                ReachRouteMethod.SelectedIndex = 1
                reachcx.IsEnabled = False : reachcm.IsEnabled = False : reachMxD.IsEnabled = False
        End Select

        reachLn.Text = Format(Cl(HNo), "0")
        reachSl.Text = Format(BS(HNo), UnitFormat)
        ' When CN is zero or negative, reachn keeps whatever text it already held.
        If CN(HNo) > 0 Then reachn.Text = Format(CN(HNo), "0.000")

        RLenLab.Content = "Reach Length (" & UnitFeet & ") "
        reachBWid.Text = Format(Hyl(HNo), UnitFormat)
        reachSSl.Text = Format(Cv(HNo), UnitFormat)
        reachmaxd.Content = "Max. Depth (" & UnitFeet & ") "
        reachMxD.Text = Format(AR(HNo), UnitFormat)


        reachcx.Text = Format(ReachX(HNo), "0.000") : reachcm.Text = Format(ReachM(HNo), "0.000")

        reachhydname.Focus()
    End Sub
    ''' <summary>
    ''' A diversion takes two consecutive numbers, with Diversion1 at the lower one, and HnoTemp is
    ''' that lower number. For HNo = 6 of type Diversion2, HnoTemp is 5: the header reads "5 &amp;
    ''' 6", the names come from HydName(5) and HydName(6), the inflow list holds 1 to 4, and the
    ''' inflow is stored in InflowA(5).
    ''' </summary>
    Public Sub SetupDivertInput()
        diverthydno.Content = HNo.ToString

        divertOptCQ.Content = "Constant Q (" & UnitQ & ") "
        divertOptFF.Content = "1st Flush Vol (" & UnitVol & ") "

        If HydType(HNo) = "Diversion2" Then HnoTemp = HNo - 1 Else HnoTemp = HNo

        ' Replaces the single number set on entry with the pair.
        diverthydno.Content = HnoTemp.ToString & " & " & (HnoTemp + 1).ToString

        If HydName(HnoTemp) <> Nothing Then
            divert1hydname.Text = HydName(HnoTemp)
        Else
            divert1hydname.Text = "<name>"
        End If

        If HydName(HnoTemp + 1) <> Nothing Then
            divert2hydname.Text = HydName(HnoTemp + 1)
        Else
            divert2hydname.Text = "<name>"
        End If

        Dim ListHydName As String = ""
        ' Setup inflow combo
        DivertInflowHyd.Items.Clear()
        For X = 1 To HnoTemp - 1

            Select Case HydName(X)
                Case "", "<name>"
                    ListHydName = HydType(X)
                Case Else
                    ListHydName = HydName(X)
            End Select

            DivertInflowHyd.Items.Add(Format(X, "##0") & " - " & ListHydName)
            If InflowA(HnoTemp) = 0 Then InflowA(HnoTemp) = 1
            DivertInflowHyd.SelectedIndex = InflowA(HnoTemp) - 1
        Next

        ' The method is read at HnoTemp, while DiversionOptions reads DivertQ, DivertRatio,
        ' DivertVol and DivertStruct at HNo.
        Call DiversionOptions(DivertMethod(HnoTemp))

        Select Case HydType(HNo)
            Case "Diversion1" : divert1hydname.Focus()
            Case Else : divert2hydname.Focus()
        End Select

    End Sub
    ''' <summary>
    ''' Checks one option button and enables only its field. Indexes 0 and 2 both go to the ratio
    ''' option. Any other value changes nothing.
    ''' </summary>
    Public Sub DiversionOptions(MethodIndex As Integer)
        Select Case MethodIndex

            Case 1
                divertCQ.IsEnabled = True
                divertFR.IsEnabled = False
                divertFF.IsEnabled = False
                divertPS.IsEnabled = False
                divertOptCQ.IsChecked = True
                divertCQ.Text = (Format(DivertQ(HNo), UnitFormat))
                divertOptCQ.Content = ("Constant Q (" & UnitQ & ")")
            Case 0, 2
                divertCQ.IsEnabled = False
                divertFR.IsEnabled = True
                divertFF.IsEnabled = False
                divertPS.IsEnabled = False
                divertOptFR.IsChecked = True
                divertFR.Text = (Format(DivertRatio(HNo), "0.00"))
            Case 3
                divertCQ.IsEnabled = False
                divertFR.IsEnabled = False
                divertFF.IsEnabled = True
                divertPS.IsEnabled = False
                divertOptFF.IsChecked = True
                divertFF.Text = (Format(DivertVol(HNo), "0.##"))
                divertOptFF.Content = ("1st Flush Vol (" & UnitVol & ")")
            Case 4
                divertCQ.IsEnabled = False
                divertFR.IsEnabled = False
                divertFF.IsEnabled = False
                divertPS.IsEnabled = True
                divertOptPS.IsChecked = True
                ' DivertStruct is used directly as the structure combo index.
                divertPS.SelectedIndex = DivertStruct(HNo)
        End Select

    End Sub

    ''' <summary>
    ''' Choosing "User" lets the time of concentration be typed and disables its compute button. Any
    ''' other method reverses this.
    ''' </summary>
    Private Sub rattcmethod_DropDownClosed(sender As Object, e As System.EventArgs) Handles rattcmethod.DropDownClosed
        Dim MethodText As String
        MethodText = (CType(rattcmethod.SelectedItem, ComboBoxItem)).Content.ToString

        Select Case MethodText
            Case "User"
                ratbuttc.IsEnabled = False
                rattc.IsEnabled = True
            Case Else
                ratbuttc.IsEnabled = True
                rattc.IsEnabled = False
        End Select
    End Sub
    ''' <summary>
    ''' Selecting all text on focus lets typing replace the whole value. The call on sender is
    ''' late-bound.
    ''' </summary>
    Private Sub rathydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles rathydname.GotFocus
        sender.SelectAll()
    End Sub
    Private Sub ratasclimb_GotFocus(sender As Object, e As RoutedEventArgs) Handles ratasclimb.GotFocus
        sender.SelectAll()
    End Sub
    Private Sub ratc_GotFocus(sender As Object, e As RoutedEventArgs) Handles ratc.GotFocus
        sender.SelectAll()
    End Sub
    Private Sub ratda_GotFocus(sender As Object, e As RoutedEventArgs) Handles ratda.GotFocus
        sender.SelectAll()
    End Sub
    Private Sub ratreclimb_GotFocus(sender As Object, e As RoutedEventArgs) Handles ratreclimb.GotFocus
        sender.SelectAll()
    End Sub
    Private Sub rattc_GotFocus(sender As Object, e As RoutedEventArgs) Handles rattc.GotFocus
        sender.SelectAll()
    End Sub

    ''' <summary>
    ''' The eight handlers set IdfIndex to 1 through 8 in button order, so Year005 gives 4 and
    ''' Year100 gives 8, and then rebuild the table grid for that index.
    ''' </summary>
    Private Sub Year001_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year001.Checked

        IdfIndex = 1
        Call SetUpTableGrid()

    End Sub
    Private Sub Year002_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year002.Checked

        IdfIndex = 2
        SetUpTableGrid()

    End Sub
    Private Sub Year003_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year003.Checked

        IdfIndex = 3
        Call SetUpTableGrid()

    End Sub
    Private Sub Year005_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year005.Checked

        IdfIndex = 4
        Call SetUpTableGrid()

    End Sub
    Private Sub Year010_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year010.Checked

        IdfIndex = 5
        Call SetUpTableGrid()

    End Sub
    Private Sub Year025_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year025.Checked

        IdfIndex = 6
        Call SetUpTableGrid()

    End Sub
    Private Sub Year050_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year050.Checked

        IdfIndex = 7
        Call SetUpTableGrid()

    End Sub
    Private Sub Year100_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Year100.Checked
        IdfIndex = 8
        Call SetUpTableGrid()
    End Sub
    ''' <summary>
    ''' Finds the highest number whose type is not empty, since Nothing compares equal to "" in VB.
    ''' It then adds one more slot, unless already at MaxHyd, so the next new hydrograph appears.
    ''' With types set at 1 to 3, the list shows 1 to 4, and item 4 has no type.
    ''' </summary>
    Public Sub SetupChartList()
        Dim HydList As New ArrayList
        Dim HListItem As String
        Dim MaxHydNoUsed As Integer = 0
        For X = 1 To MaxHyd
            If HydType(X) <> Nothing Then MaxHydNoUsed = X
        Next
        If MaxHydNoUsed < MaxHyd Then MaxHydNoUsed += 1
        HydList.Clear()
        For X = 1 To MaxHydNoUsed
            ' The "##0" number leads each item, so Val of its first three characters gives it
            ' back: "12 - REACH" reads "12 " and yields 12. This value is always replaced by one
            ' of the two branches below.
            HListItem = Format(X, "##0") & " - " & UCase(HydType(X)) & vbCr & "     " & HydName(X)
            ' A connected Pond Route is marked with "(i)" after its type.
            If HydType(X) = "Pond Route" And PondConnect(X) Then
                HListItem = Format(X, "##0") & " - " & UCase(HydType(X)) & "(i)" & vbCr & "     " & HydName(X)
            Else
                HListItem = Format(X, "##0") & " - " & UCase(HydType(X)) & vbCr & "     " & HydName(X)
            End If
            HydList.Add(HListItem)
        Next
        ChartList.ItemsSource = HydList
    End Sub
    ''' <summary>
    ''' Selects the first item whose leading number equals HNo, and leaves the selection alone when
    ''' none matches. X is the shared member, not a local. Changing SelectedIndex raises
    ''' SelectionChanged, which plots the hydrograph and opens its tab.
    ''' </summary>
    Public Sub SelectChartListItem()
        X = 0
        Dim CListItem As String

        For X = 0 To ChartList.Items.Count - 1
            CListItem = ChartList.Items(X).ToString
            If Val(Strings.Left(CListItem, 3)) = HNo Then
                ChartList.SelectedIndex = X
                Exit For
            End If
        Next
    End Sub
    Private Sub ChartsTab_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ChartsTab.MouseUp
        XText.Text = "" : YText.Text = ""
    End Sub

    ''' <summary>
    ''' Copies the numbers of the selected items into HydSelections from index 1, up to
    ''' MaxSelections, after clearing indexes 0 through MaxSelections. HNo becomes the first entry,
    ''' and then the plot and input tab follow. Any exception only beeps, leaving HNo and the
    ''' selections as far as they got.
    ''' </summary>
    Private Sub ChartList_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ChartList.SelectionChanged

        If ChartList.SelectedIndex >= 0 Then

            Try
                Dim SearchStr As String = ChartList.SelectedItem.ToString
                Array.Clear(HydSelections, 0, MaxSelections + 1)
                X = 0
                ' SearchStr is reused as the loop variable. The items are the strings built by
                ' SetupChartList.
                For Each SearchStr In ChartList.SelectedItems
                    X += 1

                    HydSelections(X) = CInt(Val(Strings.Left(SearchStr, 3)))
                    If X = MaxSelections Then Exit For
                Next

                HNo = HydSelections(1)
                PlotHyd()
                ChooseInputTab()
            Catch ex As Exception
                Beep()
            End Try

            e.Handled = True
        End If
    End Sub


End Class
