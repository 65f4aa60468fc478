' Fills the diversion input panel from the shared hydrograph arrays and keeps the chart hydrograph
' list in step with the current hydrograph number HNo. SetupDivertInput works out the first index
' of the diversion pair, restores its prefix, names, inflow choice and method, then calls
' DiversionOptions to enable one value box. SetupChartList builds one text entry per hydrograph.
' SelectChartListItem and ChartList_SelectionChanged both read the hydrograph number back from the
' first three characters of each entry, so that text layout is what links the list to the arrays.
' A selection change writes HydSelections and HNo before plotting and switching input tabs.
Imports System.Xml ' required for XmlDocument class
Imports System.IO ' required for validating directories and files
Imports System.Text.RegularExpressions ' required for using Regex class
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports C1.WPF.Appearance
Imports C1.WPF.SheetView
Imports C1.WPF.Core
Imports C1.WPF.C1Chart
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Xps

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Public Sub SetupDivertInput()

        diverthydno.Content = HNo.ToString

        ' set diversion options flow units
        divertOptCQ.Content = "Constant Q (" & UnitQ & ") " ' constant wq rate
        divertOptFF.Content = "1st Flush Vol (" & UnitVol & ") " ' 1st flush volume

        ' set diversion options radio buttons
        If HydType(HNo) = "Diversion2" Then HnoTemp = HNo - 1 Else HnoTemp = HNo
        ' A diversion uses two consecutive slots, so when HNo is the second half HnoTemp steps
        ' back one and both halves are read at HnoTemp and HnoTemp + 1; HNo 7 of type Diversion2
        ' gives HnoTemp 6 and the label "6 & 7".
        diverthydno.Content = HnoTemp.ToString & " & " & (HnoTemp + 1).ToString

        ' Prefix codes 0, 1 and 2 map to the three radio buttons; any other stored value is reset
        ' to 0 on both halves so the pair stays consistent.
        Select Case HydNamePrefix(HnoTemp)
            Case 0
                RadDivNone.IsChecked = True
            Case 1
                RadDivPre.IsChecked = True
            Case 2
                RadDivPost.IsChecked = True
            Case Else
                RadDivNone.IsChecked = True
                HydNamePrefix(HnoTemp) = 0
                HydNamePrefix(HnoTemp + 1) = 0
        End Select

        ' In VB a String compared with Nothing treats Nothing as an empty string, so both an unset
        ' and an empty name show the "<name>" placeholder.
        If HydName(HnoTemp) <> Nothing Then divert1hydname.Text = HydName(HnoTemp) Else divert1hydname.Text = "<name>"
        If HydName(HnoTemp + 1) <> Nothing Then divert2hydname.Text = HydName(HnoTemp + 1) Else divert2hydname.Text = "<name>"

        ' set inflow hydrograph selections
        Dim HydNameTemp As String = ""
        DivertInflowHyd.Items.Clear()

        ' Only hydrographs numbered before the diversion pair are offered as inflow, so HnoTemp 6
        ' lists items 1 to 5 and HnoTemp 1 lists none.
        Dim MaxHydTemp As Integer = HnoTemp - 1
        For X = 1 To MaxHydTemp
            Select Case HydName(X)
                ' Unnamed hydrographs are listed by their type instead, and the GoTo skips adding
                ' a prefix to them.
                Case "", "<name>" ' no hydrograph named at this index
                    HydNameTemp = HydType(X)
                    GoTo AddItems
                Case Else ' valid hydrograph named at this index
                    HydNameTemp = HydName(X)
                    If HydNamePrefix(X) > 0 Then HydNameTemp = GetHydNamePrefix(HydNamePrefix(X)) & " " & HydNameTemp
            End Select
AddItems:
            DivertInflowHyd.Items.Add(Format(X, "##0") & " - " & HydNameTemp)

            ' An unset inflow of 0 is treated as 1, and because SelectedIndex is zero-based an
            ' inflow of 3 selects the third item.
            If InflowA(HnoTemp) = 0 Then InflowA(HnoTemp) = 1
            DivertInflowHyd.SelectedIndex = InflowA(HnoTemp) - 1
        Next X
        DiversionOptions(DivertMethod(HnoTemp))

        ' Focus goes to the name box of whichever half of the pair HNo points at.
        Select Case HydType(HNo)
            Case "Diversion1"
                divert1hydname.Focus()
            Case Else
                divert2hydname.Focus()
        End Select

    End Sub

    ''' <summary>
    ''' Enables one of the four diversion inputs and checks its radio button for methods 0 to 4,
    ''' with 0 treated like fixed ratio; other values leave the controls unchanged. Stored values
    ''' are read at HNo, not at the pair's first index.
    ''' </summary>
    Public Sub DiversionOptions(ByVal MethodIndex As Integer)

        Select Case MethodIndex
            Case 1 ' q
                divertCQ.IsEnabled = True : divertFR.IsEnabled = False : divertFF.IsEnabled = False : divertPS.IsEnabled = False
                divertOptCQ.IsChecked = True
                divertCQ.Text = Format(DivertQ(HNo), UnitFormat)
                divertOptCQ.Content = "Constant Q (" & UnitQ & ")"

            Case 0, 2 ' fixed ratio
                divertCQ.IsEnabled = False : divertFR.IsEnabled = True : divertFF.IsEnabled = False : divertPS.IsEnabled = False
                divertOptFR.IsChecked = True
                divertFR.Text = Format(DivertRatio(HNo), "0.00")

            Case 3 ' first flush
                divertCQ.IsEnabled = False : divertFR.IsEnabled = False : divertFF.IsEnabled = True : divertPS.IsEnabled = False
                divertOptFF.IsChecked = True
                divertFF.Text = Format(DivertVol(HNo), "0.##")
                divertOptFF.Content = "1st Flush Vol (" & UnitVol & ")"

            Case 4 ' pump/structure
                divertCQ.IsEnabled = False : divertFR.IsEnabled = False : divertFF.IsEnabled = False : divertPS.IsEnabled = True
                divertOptPS.IsChecked = True
                ' The stored structure number is used directly as the zero-based combo index.
                divertPS.SelectedIndex = DivertStruct(HNo)

        End Select
    End Sub

    ''' <summary>
    ''' Choosing "User" turns on direct entry in rattc and turns off ratbuttc; any other method does
    ''' the reverse.
    ''' </summary>
    Private Sub rattcmethod_DropDownClosed(sender As Object, e As EventArgs) Handles rattcmethod.DropDownClosed
        Select Case CType(rattcmethod.SelectedItem, ComboBoxItem).Content.ToString
            Case "User"
                ratbuttc.IsEnabled = False
                rattc.IsEnabled = True
            Case Else
                ratbuttc.IsEnabled = True
                rattc.IsEnabled = False
        End Select

    End Sub


    ''' <summary>
    ''' These focus handlers select the box's existing text so that typing replaces it; sender is
    ''' used late-bound.
    ''' </summary>
    Private Sub rathydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles rathydname.GotFocus
        sender.SelectAll()
    End Sub
    Private Sub ratasclimb_GotFocus(sender As Object, e As RoutedEventArgs) Handles ratasclimb.GotFocus
        sender.SelectAll()
    End Sub

    Private Sub ratc_GotFocus(sender As Object, e As RoutedEventArgs) Handles RationalCoefficient.GotFocus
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

#Region "Solved Grid Functions"
    ''' <summary>
    ''' The return-period radios map to IdfIndex 1 to 8 by position rather than by year (Year005 is
    ''' 4), and each rebuilds the table grid.
    ''' </summary>
    Private Sub Year001_Checked(sender As Object, e As RoutedEventArgs) Handles Year001.Checked
        IdfIndex = 1
        SetUpTableGrid()
    End Sub

    Private Sub Year002_Checked(sender As Object, e As RoutedEventArgs) Handles Year002.Checked
        IdfIndex = 2
        SetUpTableGrid()
    End Sub

    Private Sub Year003_Checked(sender As Object, e As RoutedEventArgs) Handles Year003.Checked
        IdfIndex = 3
        SetUpTableGrid()
    End Sub

    Private Sub Year005_Checked(sender As Object, e As RoutedEventArgs) Handles Year005.Checked
        IdfIndex = 4
        SetUpTableGrid()
    End Sub

    Private Sub Year010_Checked(sender As Object, e As RoutedEventArgs) Handles Year010.Checked
        IdfIndex = 5
        SetUpTableGrid()
    End Sub

    Private Sub Year025_Checked(sender As Object, e As RoutedEventArgs) Handles Year025.Checked
        IdfIndex = 6
        SetUpTableGrid()
    End Sub

    Private Sub Year050_Checked(sender As Object, e As RoutedEventArgs) Handles Year050.Checked
        IdfIndex = 7
        SetUpTableGrid()
    End Sub

    Private Sub Year100_Checked(sender As Object, e As RoutedEventArgs) Handles Year100.Checked
        IdfIndex = 8
        SetUpTableGrid()
    End Sub
#End Region

    Public Sub SetupChartList()

        Dim TempList As New ArrayList
        Dim HydNameTemp As String
        Dim MaxUsedHyd As Integer = 0
        Dim MyEntry As String = ""

        ' MaxUsedHyd ends as the highest index with a type set; gaps below it are still listed.
        For X = 1 To MaxHyd
            If HydType(X) <> Nothing Then MaxUsedHyd = X
        Next
        ' One extra empty slot is listed when there is room, so types at 1 to 4 with MaxHyd 20
        ' give five entries.
        If MaxUsedHyd < MaxHyd Then MaxUsedHyd += 1


        TempList.Clear()
        For X = 1 To MaxUsedHyd

            HydNameTemp = HydName(X)
            If HydNamePrefix(X) > 0 Then HydNameTemp = GetHydNamePrefix(HydNamePrefix(X)) & " " & HydNameTemp

            MyEntry = Format(X, "##0") & " - " & UCase(HydType(X)) & vbCr & "     " & HydNameTemp
            ' Each entry is the number, " - ", the upper-cased type, a carriage return and the
            ' indented, prefixed name; a connected Pond Route gets "(i)" after its type.
            If HydType(X) = "Pond Route" And PondConnect(X) = True Then MyEntry = Format(X, "##0") & " - " & UCase(HydType(X)) & "(i)" & vbCr & "     " & HydNameTemp Else MyEntry = Format(X, "##0") & " - " & UCase(HydType(X)) & vbCr & "     " & HydNameTemp
            TempList.Add(MyEntry)
        Next
        ChartList.ItemsSource = TempList

    End Sub

    ''' <summary>
    ''' Finds the list entry whose leading number equals HNo. Val on the first three characters
    ''' stops at the first non-numeric character, so "7 - POND" gives 7 and "12 - ..." gives 12.
    ''' </summary>
    Public Sub SelectChartListItem()

        Dim TempEntry As String
        X = 0

        For X = 0 To ChartList.Items.Count - 1

            TempEntry = ChartList.Items(X).ToString
            If Val(Strings.Left(TempEntry, 3)) = HNo Then
                ChartList.SelectedIndex = X
                Exit For
            End If

        Next

    End Sub

    Private Sub ChartsTab_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles ChartsTab.MouseUp

        ' Clicking the charts tab clears both axis text boxes and hides the font and grid settings
        ' panels.
        XText.Text = ""
        YText.Text = ""

        GroupFont.Visibility = Windows.Visibility.Collapsed
        GridSettings.Visibility = Windows.Visibility.Collapsed

    End Sub

    Private Sub ChartList_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ChartList.SelectionChanged

        ' Returns when nothing is selected, so HydSelections and HNo are not touched.
        If ChartList.SelectedIndex < 0 Then Exit Sub
        Dim TempEntry As String

        Try
            TempEntry = ChartList.SelectedItem.ToString
            ' Clears indices 0 to MaxSelections, then fills HydSelections from 1 in selection
            ' order, stopping at MaxSelections entries.
            Array.Clear(HydSelections, 0, MaxSelections + 1)

            X = 0
            For Each HydNo In ChartList.SelectedItems
                TempEntry = HydNo
                X += 1
                HydSelections(X) = Val(Strings.Left(TempEntry, 3))
                If X = MaxSelections Then

                    Exit For
                End If
            Next

            ' The first selected hydrograph becomes the current one used by the input tab.
            HNo = HydSelections(1)

            ' ModRatRow is reset before PlotHyd runs.
            ModRatRow = 0
            PlotHyd()
            ChooseInputTab()


        Catch ex As Exception
            ' Any error during selection, plotting or tab switching only beeps.
            Beep()
        End Try

        ' Marks the routed SelectionChanged event as handled so it does not bubble to parent
        ' controls.
        e.Handled = True

    End Sub
End Class
