' Places and labels the hydrograph icons on the plan canvas, and reads, checks and routes the
' channel-reach input form. Labels are found by name on Canvas1, and their text follows the
' ShowPlanLabels and labelContent settings that the label button cycles through. The size slider
' rescales icons and selection rectangles, then repositions each label. The reach OK handler
' validates the form, stores values into arrays indexed by HNo, and derives routing coefficients x
' and m. It then runs the chosen routing method and refreshes the plan, grids and charts in a
' fixed order.
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO
Imports System.Deployment.Application

Imports System.Windows.Shapes
Imports System.Windows.Media.Animation
Imports System.Windows
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Math
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports System.Windows.Media
Partial Public Class MainWindow

    Inherits System.Windows.Window

    ''' <summary>
    ''' Picks a label placement code for hydrograph XX: 1 (left, raised), 2 (left, centred), -1 or
    ''' -2 (right of the icon, centred), as used by DrawPlanLabels.
    ''' </summary>
    Public Function LabelAdjustX(ByVal XX As Integer) As Integer

        LabelAdjustX = 1


        Select Case HydType(XX)

            ' Runoff-type hydrographs have no upstream node to avoid, so their label always goes
            ' on the left.
            Case "NRCS Runoff", "Rational", "Mod Rational", "Manual", "Malcom"

                LabelAdjustX = 1

            Case "Junction"

                ' Averages the X of every hydrograph 1..XX that ComboSel marks as feeding this
                ' junction. For example, junction at X 300 with inflows at 100 and 200 gives a
                ' mean of 150, so 300 > 150 returns -2 and the label sits on the right, away from
                ' the incoming links.
                Dim XXX As Integer
                Dim XTotal As Integer
                Dim XCount As Integer
                XTotal = 0
                XCount = 0
                For XXX = 1 To XX
                    If ComboSel(XX, XXX) = True Then
                        XTotal = XTotal + XCoord(XXX)
                        XCount = XCount + 1
                    End If
                Next
                ' With no marked inflows the mean is undefined, so the default 1 is kept rather
                ' than dividing by zero.
                If XCount > 0 Then
                    If XCoord(XX) > XTotal / XCount Then
                        LabelAdjustX = -2
                    Else
                        LabelAdjustX = 2
                    End If
                End If

            Case Else

                ' Other hydrographs compare only against their single inflow InflowA. If the node
                ' lies right of its inflow, the label goes on the right, so it does not cover the
                ' connecting line.
                If XCoord(XX) > XCoord(InflowA(XX)) Then

                    LabelAdjustX = -1

                Else
                    LabelAdjustX = 1
                End If

        End Select

    End Function

    ''' <summary>
    ''' Updates the text, font and position of the canvas label named for hydrograph XX. The label
    ''' must already exist on Canvas1; if none matches, nothing changes.
    ''' </summary>
    Public Sub DrawPlanLabels(ByVal XX As Integer)

        Dim X1 As Double
        X1 = 0
        Dim Y1 As Double
        Y1 = 0
        ' XCoord/YCoord hold icon centres, so X1/Y1 become the icon's top-left corner for the
        ' offsets below.
        Y1 = YCoord(XX) - 0.5 * IconHt
        X1 = XCoord(XX) - 0.5 * IconWid

        IconLabel = New Label

        For Each IconLabel In Canvas1.Children.OfType(Of Label)()


            ' Labels are matched by a zero-padded name, e.g. XX = 7 matches "H007".
            If IconLabel.Name = "H" & Format(XX, "000") Then

                ' An unnamed hydrograph always shows its number, whatever the mode. A prefix code
                ' above 0 puts GetHydNamePrefix's text before the name.
                If HydName(XX) = "" Or labelContent = "Number" Then
                    IconLabel.Content = (XX).ToString
                ElseIf labelContent = "Number and Label" Then

                    IconLabel.Content = HydName(XX)
                    If HydNamePrefix(XX) > 0 Then IconLabel.Content = GetHydNamePrefix(HydNamePrefix(XX)) & " " & IconLabel.Content
                    ' Combined mode yields e.g. "7 - <prefix> <name>".
                    IconLabel.Content = XX.ToString & " - " & IconLabel.Content

                Else

                    IconLabel.Content = HydName(XX)
                    If HydNamePrefix(XX) > 0 Then IconLabel.Content = GetHydNamePrefix(HydNamePrefix(XX)) & " " & IconLabel.Content

                End If

                IconLabel.Foreground = Brushes.Black
                IconLabel.FontFamily = New System.Windows.Media.FontFamily("Arial")
                IconLabel.FontSize = 12
                ' Measuring with unbounded space fills DesiredSize now, before any layout pass, so
                ' the label width can be used to right-align it against the icon.
                IconLabel.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))

                Dim size As System.Windows.Size = IconLabel.DesiredSize
                Select Case LabelAdjustX(XX)

                    Case 1

                        ' Code 1 places the label's right edge at the icon's left edge, centred on
                        ' the icon's top edge rather than its middle.
                        IconLabel.SetValue(Canvas.LeftProperty, X1 - size.Width * 1)
                        IconLabel.SetValue(Canvas.TopProperty, Y1 - size.Height * 0.5)


                    Case -1

                        ' Codes -1 and -2 both put the label just past the icon's right edge,
                        ' vertically centred on the icon.
                        IconLabel.SetValue(Canvas.LeftProperty, X1 + IconWid)
                        IconLabel.SetValue(Canvas.TopProperty, Y1 + IconHt * 0.5 - size.Height * 0.5)


                    Case 2

                        IconLabel.SetValue(Canvas.LeftProperty, X1 - size.Width * 1)
                        IconLabel.SetValue(Canvas.TopProperty, Y1 + IconHt * 0.5 - size.Height * 0.5)


                    Case -2

                        IconLabel.SetValue(Canvas.LeftProperty, X1 + IconWid)
                        IconLabel.SetValue(Canvas.TopProperty, Y1 + IconHt * 0.5 - size.Height * 0.5)


                End Select


                ' Hidden rather than Collapsed keeps the label measured and placed, so toggling
                ' back needs no re-layout.
                If ShowPlanLabels Then
                    IconLabel.Visibility = Visibility.Visible
                Else
                    IconLabel.Visibility = Visibility.Hidden
                End If
            End If

        Next

    End Sub

    Private Sub LableBut_Click(sender As Object, e As RoutedEventArgs) Handles LableBut.Click

        ' Each click advances hidden → Label → Number → Number and Label → hidden. Any
        ' unrecognised labelContent while visible also falls through to the Else and restarts at
        ' Label.
        If ShowPlanLabels And labelContent = "Label" Then
            labelContent = "Number"
        ElseIf ShowPlanLabels And labelContent = "Number" Then
            labelContent = "Number and Label"
        ElseIf ShowPlanLabels And labelContent = "Number and Label" Then

            ShowPlanLabels = False

        Else
            ShowPlanLabels = True
            labelContent = "Label"
        End If

        Dim ww As Integer
        ' Redraws every hydrograph 1..MaxHyd so all labels switch mode together.
        For ww = 1 To MaxHyd

            DrawPlanLabels(ww)

        Next

    End Sub

    Private Sub PlanSlider_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles PlanSlider.ValueChanged

        Dim iname As String

        ' ValueChanged can fire while the window is still being built, before the canvas and
        ' rectangles are ready, so those early events are ignored.
        If Me.IsLoaded = True Then

            ' Icons are 50 units times the slider value, e.g. slider 1.2 gives 60 × 60.
            IconWid = 50 * PlanSlider.Value
            IconHt = 50 * PlanSlider.Value
            ' Selection rectangles are 20% larger than the icon. With a 60 icon they are 72, and
            ' the offset (72 − 60) / 2 = 6 centres the icon inside them.
            SelRect1.Width = IconWid * 1.2
            SelRect1.Height = IconHt * 1.2
            RectOffsetX = (SelRect1.Width - IconWid) / 2
            RectOffsetY = (SelRect1.Height - IconHt) / 2

            SelRect2.Width = SelRect1.Width
            SelRect2.Height = SelRect1.Height
            SelRect3.Width = SelRect1.Width
            SelRect3.Height = SelRect1.Height
            SelRect4.Width = SelRect1.Width
            SelRect4.Height = SelRect1.Height
            SelRect5.Width = SelRect1.Width
            SelRect5.Height = SelRect1.Height
            SelRect6.Width = SelRect1.Width
            SelRect6.Height = SelRect1.Height

            Dim image1 As Image
            For Each image1 In Canvas1.Children.OfType(Of Image)()

                iname = image1.GetValue(Image.NameProperty)
                ' Each canvas image name must end in three digits giving its hydrograph number,
                ' matching the "H000" label scheme. The result goes into the shared field X.
                X = CInt(Microsoft.VisualBasic.Right(iname, 3))

                ' Images whose number is 0 or beyond MaxHyd are left at their old size and
                ' position.
                If X > 0 And X <= MaxHyd Then

                    image1.Width = IconWid
                    image1.Height = IconHt
                    Dim X1 As Double
                    X1 = 0
                    Dim Y1 As Double
                    Y1 = 0

                    ' Recentres the resized icon on its stored centre point, then moves its label
                    ' to match the new icon size.
                    Y1 = YCoord(X) - 0.5 * IconHt
                    X1 = XCoord(X) - 0.5 * IconWid

                    image1.SetValue(Canvas.LeftProperty, X1)
                    image1.SetValue(Canvas.TopProperty, Y1)

                    DrawPlanLabels(X)

                End If
            Next

            ' Connection lines run between icon positions, so they are redrawn once after all
            ' icons move.
            DrawConnections()

        End If


    End Sub

    Private Sub Juncthydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles Juncthydname.GotFocus

        ' Late-bound call on the sender: selecting all text on focus lets a new entry replace the
        ' old value.
        sender.SelectAll()

    End Sub

    ''' <summary>
    ''' Validates the reach form, stores it under hydrograph HNo, derives x and m, routes the
    ''' hydrograph and refreshes the displays. Any failed check shows a message, focuses the bad
    ''' field and leaves without routing.
    ''' </summary>
    Private Sub reachButOk_Click(sender As Object, e As RoutedEventArgs) Handles reachButOk.Click

        If reachhydname.Text = "" Then
            MessageBox.Show("Please enter a name for this hydrograph", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            reachhydname.Focus()
            Exit Sub
        End If

        ' Prefix codes are 0 none, 1 prefix, 2 postfix. If no radio button is checked, the
        ' previous code is kept.
        If RadReachNone.IsChecked Then
            HydNamePrefix(HNo) = 0
        ElseIf RadReachPre.IsChecked Then
            HydNamePrefix(HNo) = 1
        ElseIf RadReachPost.IsChecked Then
            HydNamePrefix(HNo) = 2
        End If
        ' Name, method and section type are stored before the numeric checks, so a later early
        ' exit still leaves these three updated.
        HydName(HNo) = reachhydname.Text
        ReachMethod(HNo) = CType(ReachRouteMethod.SelectedItem, ComboBoxItem).Content.ToString
        ReachType(HNo) = CType(ReachSecType.SelectedItem, ComboBoxItem).Content.ToString

        Dim KTg As Single
        Dim A As Single

        ' Val returns 0 for blank or non-numeric text, so empty fields fail every "> 0" check.
        If Val(reachLn.Text) <= 0 Then
            MessageBox.Show("Channel/Pipe length must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
            reachLn.Focus()
            Exit Sub
        End If

        Select Case ReachType(HNo)

            Case "Trapezoidal", "Rectangular"

                ' x/m routing coefficients

                reachcx.Text = Nothing
                reachcm.Text = Nothing

                ' A rectangle is a trapezoid with zero side slope, so the field is forced to 0 and
                ' both shapes share one formula below.
                If ReachType(HNo) = "Rectangular" Then reachSSl.Text = "0"

                If Val(reachSl.Text) <= 0 Then
                    MessageBox.Show("Channel slope must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachSl.Focus()
                    Exit Sub
                End If
                If Val(reachn.Text) <= 0 Or Val(reachn.Text) >= 1 Then
                    MessageBox.Show("Manning's n must be > 0 and < 1", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachn.Focus()
                    Exit Sub
                End If
                ' Minimum widths scale with SIFeetFactor, so the limit stays 5 ft in the active
                ' unit system.
                If Val(reachBWid.Text) < 5 * SIFeetFactor And ReachType(HNo) <> "Circular" And ReachMethod(HNo) = "Modified Att-Kin" Then
                    MessageBox.Show("Channel bottom width must be >= " & (5 * SIFeetFactor).ToString & " " & UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachBWid.Focus()
                    Exit Sub
                End If
                If Val(reachBWid.Text) <= 0 And ReachMethod(HNo) = "Muskingum-Cunge" Then
                    MessageBox.Show("Channel bottom width must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachBWid.Focus()
                    Exit Sub
                End If
                If Val(reachMxD.Text) <= 0 And ReachMethod(HNo) = "Modified Att-Kin" Then
                    MessageBox.Show("Channel depth must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachMxD.Focus()
                    Exit Sub
                End If

            Case "Triangular"

                ' x/m routing coefficients

                reachcx.Text = Nothing
                reachcm.Text = Nothing
                ' A triangle has no bottom width, and depth is written as "n/a", which Val later
                ' reads as 0.
                reachBWid.Text = "0"
                reachMxD.Text = "n/a"

                If Val(reachSl.Text) <= 0 Then
                    MessageBox.Show("Channel slope must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachSl.Focus()
                    Exit Sub
                End If
                If Val(reachn.Text) <= 0 Or Val(reachn.Text) >= 1 Then
                    MessageBox.Show("Manning's n must be > 0 and < 1", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachn.Focus()
                    Exit Sub
                End If
                If Val(reachSSl.Text) <= 0 Then
                    MessageBox.Show("Side slope must be >= 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachSSl.Focus()
                    Exit Sub
                End If

            Case "Circular"

                ' x/m routing coefficients

                reachcx.Text = Nothing
                reachcm.Text = Nothing
                reachMxD.Text = "n/a"
                reachSSl.Text = "n/a"
                ' Circular pipes are accepted only with Modified Att-Kin; any other method is
                ' rejected before the other checks.
                If ReachMethod(HNo) <> "Modified Att-Kin" Then
                    MessageBox.Show("Circular section is not applicable to Muskingum-Cunge method", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                If Val(reachn.Text) <= 0 Or Val(reachn.Text) >= 1 Then
                    MessageBox.Show("Manning's n must be > 0 and < 1", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachn.Focus()
                    Exit Sub
                End If
                If Val(reachSl.Text) <= 0 Then
                    MessageBox.Show("Pipe slope must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachSl.Focus()
                    Exit Sub
                End If
                ' For pipes, reachBWid holds the diameter, with a 1 ft minimum scaled by
                ' SIFeetFactor.
                If Val(reachBWid.Text) < 1 * SIFeetFactor Then
                    MessageBox.Show("Pipe diameter must be >= " & (1 * SIFeetFactor).ToString & " " & UnitFeet, "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachBWid.Focus()
                    Exit Sub
                End If

            Case "Known x/m"

                ' user specified entered values of x and m
                reachSl.Text = Nothing
                ' Geometry fields are cleared, so their stored values below become 0 for a Known
                ' x/m reach.
                reachBWid.Text = Nothing
                reachSSl.Text = Nothing
                reachMxD.Text = Nothing

                If ReachMethod(HNo) <> "Modified Att-Kin" Then
                    MessageBox.Show("Known x /m is not applicable to Muskingum-Cunge method", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                If Val(reachcx.Text) <= 0 Then
                    MessageBox.Show("CoeffB x must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachcx.Focus()
                    Exit Sub
                End If
                If Val(reachcm.Text) <= 0 Then
                    MessageBox.Show("Exponent m must be > 0", "Input Error", MessageBoxButton.OK, MessageBoxImage.Error)
                    reachcm.Focus()
                    Exit Sub
                End If

            Case Else
        End Select

        ' The inflow list is zero-based while hydrograph numbers start at 1.
        InflowA(HNo) = InflowHyd.SelectedIndex + 1

        ' Field mapping: Cl length, AR depth, CN and ReachNv Manning's n, BS slope, Hyl bottom
        ' width or diameter, Cv side slope.
        Cl(HNo) = CSng(Val(reachLn.Text))
        AR(HNo) = CSng(Val(reachMxD.Text))
        CN(HNo) = CSng(Val(reachn.Text))
        ReachNv(HNo) = CSng(Val(reachn.Text))
        BS(HNo) = CSng(Val(reachSl.Text))
        Hyl(HNo) = CSng(Val(reachBWid.Text))
        Cv(HNo) = CSng(Val(reachSSl.Text))
        ' A reach has no time-of-concentration data of its own, so those fields are cleared.
        TcMethod(HNo) = Nothing
        Tc(HNo) = 0.0
        RLF(HNo) = 0.0
        ALF(HNo) = 0.0

        Select Case ReachType(HNo)

            Case "Trapezoidal", "Rectangular"

                ' x = 1.49/n · √(S/100) / b^0.667, with slope entered in percent and hence divided
                ' by 100.
                ReachX(HNo) = 1.49 / ReachNv(HNo) * ((BS(HNo) / 100) ^ 0.5 / Hyl(HNo) ^ 0.667)
                ' Builds P/b = 1 + (2d/b)·√(1+z²), the wetted perimeter over bottom width, then
                ' takes (b/P)^0.667.
                KTg = ((2 * AR(HNo)) / Hyl(HNo))
                KTg = 1 + KTg * (1 + (Cv(HNo) ^ 2)) ^ 0.5
                KTg = (1 / KTg) ^ 0.667
                A = (Hyl(HNo) * AR(HNo)) + (Cv(HNo) * (AR(HNo) ^ 2))
                ' m is chosen so that A^m equals A^1.667·(b/P)^0.667, with A = b·d + z·d².
                ' Example: b = 10, d = 2, z = 0 gives P/b = 1.4 and A = 20, so m ≈ (4.994 − 0.224)
                ' / 2.996 ≈ 1.59.
                KTg = (Log((A ^ 1.667) * KTg)) / (Log(A))
                ReachM(HNo) = KTg
                ' A non-positive m, or any method other than Modified Att-Kin, falls back to 1/0.6
                ' ≈ 1.667.
                If ReachM(HNo) <= 0 Or ReachMethod(HNo) <> "Modified Att-Kin" Then
                    ReachM(HNo) = 1 / 0.6
                End If

            Case "Triangular"

                ' Triangular sections use x = 0.94/n · √(S/100) / z^0.333 with a fixed m of 1/0.75
                ' ≈ 1.333.
                ReachX(HNo) = 0.94 / ReachNv(HNo) * ((BS(HNo) / 100) ^ 0.5 / Cv(HNo) ^ 0.333)
                ReachM(HNo) = 1 / 0.75

            Case "Circular"

                ' Circular pipes use x = 0.804/n · √(S/100) · D^0.1667 with a fixed m of 1.25.
                ReachX(HNo) = 0.804 / ReachNv(HNo) * ((BS(HNo) / 100) ^ 0.5 * Hyl(HNo) ^ 0.1667)
                ReachM(HNo) = 1 / 0.8

            Case Else

                ' Known x/m takes both coefficients as typed; both were checked to be above 0.
                ReachX(HNo) = CSng(Val(reachcx.Text))
                ReachM(HNo) = CSng(Val(reachcm.Text))

        End Select

        ' A blank method defaults to Modified Att-Kin before dispatching.
        If ReachMethod(HNo) = "" Then ReachMethod(HNo) = "Modified Att-Kin"

        Dim ii As Integer
        Dim yy As Object

        Select Case ReachMethod(HNo)

            Case "Modified Att-Kin"

                ' PreReach fills Rcf for each of the Idf storm frequencies, and these are checked
                ' before ComputeReach runs.
                PreReach()

                For ii = 1 To Idf
                    ' A coefficient of 1 or more is reported per frequency. OK continues, while
                    ' Cancel (MessageBoxResult value 2) leaves before ComputeReach and the display
                    ' refresh.
                    If Rcf(HNo, ii) >= 1 Then
                        Msg = "Routing coefficient for " & GetReturnPeriod(ii) & "-yr frequency is outside useful range." _
                        & vbCr & "This occurs when the routing time is less than than the Time Interval." _
                        & vbCr & "Increase the Reach Length or use a smaller Time Interval." _
                        & vbCr & "A channel routing procedure may not be required in this case."
                        yy = MessageBox.Show(Msg, "Channel Reach", MessageBoxButton.OKCancel, MessageBoxImage.Information)
                        If yy = 2 Then Exit Sub
                    End If
                Next

                ComputeReach()

            Case "Muskingum-Cunge"

                ' Muskingum-Cunge runs its own preparation and compute steps and skips the
                ' coefficient warning.
                PreReachMC()

                For ii = 1 To Idf

                Next

                ComputeReachMC()

            Case Else

        End Select

        ReachBar.Visibility = Windows.Visibility.Visible
        ReachBar.Minimum = 0
        ReachBar.Maximum = 100
        ReachBar.Value = 0
        Dim progressValue As Double
        progressValue = 0.0
        Dim updpbd As UpdateProgressBarDelegate
        updpbd = New UpdateProgressBarDelegate(AddressOf ReachBar.SetValue)

        ' Each Background-priority Invoke lets pending rendering run, so the bar visibly fills in
        ' about 500 steps of 0.2. RangeBase coerces any value past Maximum to 100, which ends the
        ' loop.
        Do Until ReachBar.Value = ReachBar.Maximum
            progressValue += 0.2
            Dispatcher.Invoke(updpbd, DispatcherPriority.Background, Primitives.RangeBase.ValueProperty, progressValue)
        Loop

        ReachBar.Visibility = Windows.Visibility.Hidden

        ' The centre of mass and connections are refreshed before the label, then the tables, the
        ' quick results for HNo and the charts are rebuilt.
        CalcCenterOfMass(HNo)
        DrawConnections()
        DrawPlanLabels(HNo)

        SetUpTableGrid()
        UpdateQuickResultsGrid(HNo)
        PlotHyd()
        SetupChartList()
        ' Marks the project as changed so it is offered for saving.
        INeedSaved.ProjectFile = True

        ' Reloads the reach form after the new values are stored.
        SetupReachInput()

    End Sub

    Private Sub reachhydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles reachhydname.GotFocus

        sender.SelectAll()

    End Sub

    Private Sub routehydname_GotFocus(sender As Object, e As RoutedEventArgs) Handles routehydname.GotFocus

        sender.SelectAll()

    End Sub

    Private Sub reachBWid_GotFocus(sender As Object, e As RoutedEventArgs) Handles reachBWid.GotFocus

        sender.SelectAll()

    End Sub

    Private Sub reachcm_GotFocus(sender As Object, e As RoutedEventArgs) Handles reachcm.GotFocus

        sender.SelectAll()

    End Sub

    Private Sub reachcx_GotFocus(sender As Object, e As RoutedEventArgs) Handles reachcx.GotFocus

        sender.SelectAll()

    End Sub

    Private Sub reachLn_GotFocus(sender As Object, e As RoutedEventArgs) Handles reachLn.GotFocus

        sender.SelectAll()

    End Sub

    Private Sub reachSl_GotFocus(sender As Object, e As RoutedEventArgs) Handles reachSl.GotFocus

        sender.SelectAll()

    End Sub

    Private Sub reachSSl_GotFocus(sender As Object, e As RoutedEventArgs) Handles reachSSl.GotFocus

        sender.SelectAll()

    End Sub

    Private Sub reachMxD_GotFocus(sender As Object, e As RoutedEventArgs) Handles reachMxD.GotFocus

        sender.SelectAll()

    End Sub

    Private Sub ReachRouteMethod_DropDownClosed(sender As Object, e As EventArgs) Handles ReachRouteMethod.DropDownClosed

        ' Reads the text after the list closes. Modified Att-Kin enables the x, m and depth
        ' fields, Muskingum-Cunge disables them, and any other text leaves them unchanged.
        Select Case ReachRouteMethod.Text

            Case "Modified Att-Kin"

                reachcx.IsEnabled = True
                reachcm.IsEnabled = True

                reachMxD.IsEnabled = True


            Case "Muskingum-Cunge"

                reachcx.IsEnabled = False
                reachcm.IsEnabled = False

                reachMxD.IsEnabled = False


            Case Else


        End Select

    End Sub

End Class
