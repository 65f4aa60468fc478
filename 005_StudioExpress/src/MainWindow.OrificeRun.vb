' Validates the inputs of the orifice selected by OrNo and fills its result arrays by calling
' Orifice.ComputeOrifice once per point, then refreshes the grids and plots. Each call takes its
' flow from index 0 of OrQ and leaves its result at index 0 of OrQ, OrHead, OrArea and OrVel, and
' it signals failure through the shared ErrorCalcStop flag. The click handler copies each
' successful slot-0 result into slots 1..n, stores the count in NPointsOr and sets OrCurrentCalc
' when results exist. The settings handler either rebuilds the project after a unit change or
' clears the results of every orifice, and the canvas handler switches between section and profile
' views.
Imports System.Deployment.Application
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Input
Imports C1.WPF.C1Chart
Imports Microsoft.Win32
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits Window

#Region "Orifice"


    Private Sub ButOrOk_Click(sender As Object, e As RoutedEventArgs) Handles ButOrOk.Click
        Dim Hincrem As Single
        Dim NoOrfPts As Integer
        Dim HeadW As Single
        Dim InitialHead As Single

        ' Cleared before validation, so any early Return below leaves the orifice flagged as not
        ' calculated even though its old arrays are untouched.
        OrCurrentCalc(OrNo) = False

        ' A blank name gets a default, for example "Orifice 3" when OrNo is 3.
        If (OrId(OrNo) = "") Then
            OrId(OrNo) = "Orifice " & CStr(OrNo)
            UpdateOrifInputGrid()
        End If

        ' Type 2 needs both a rise, held in OrDia, and a span; the other types need only a
        ' diameter.
        If OrType(OrNo) = 2 Then
            If OrDia(OrNo) <= 0 Then
                Msg = "Orifice Rise must be > 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)

                Return
            End If

            If OrSpan(OrNo) <= 0 Then
                Msg = "Orifice Span must be > 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If
        Else
            If OrDia(OrNo) <= 0 Then
                Msg = "Orifice Diameter must be > 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If
        End If

        ' For type 3 a missing or non-positive hole count becomes 1 instead of being rejected, but
        ' the plate height must be given.
        If OrType(OrNo) = 3 Then  'Plate
            If OrHoles(OrNo) <= 0 Then
                OrHoles(OrNo) = 1
            End If

            If OrHt(OrNo) <= 0 Then
                Msg = "Orifice Plate Height must be > 0"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If
        End If

        ' Types 1 and 2 are located by centroid elevation and type 3 by invert elevation, so the
        ' message wording follows the type.
        If OrElev(OrNo) <= 0 Then
            If OrType(OrNo) = 2 Then
                Msg = "Centroid Elevation must be > 0"
            ElseIf OrType(OrNo) = 1 Then
                Msg = "Centroid Elevation must be > 0"
            ElseIf OrType(OrNo) = 3 Then
                Msg = "Invert Elevation must be > 0"
            End If
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If

        ' The limit is half the opening converted to feet: with OrDia 24 and InchesPerFt 12 it is
        ' 24 / 12 * 0.5 = 1.0, so the maximum headwater must exceed 1.0.
        If OrMaxHd(OrNo) <= OrDia(OrNo) / InchesPerFt * 0.5 Then
            Msg = "Maximum Headwater must be > " & Format(OrDia(OrNo) / InchesPerFt * 0.5, UnitFormat) & " " & UnitFeet
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If

        ' A non-positive coefficient falls back to the default OrificeCoefficient.
        If OrCoeff(OrNo) <= 0 Then OrCoeff(OrNo) = OrificeCoefficient

        ' Type 3 ignores tailwater. For the other types, with elevation 100 and maximum head 5,
        ' any tailwater of 105 or more is rejected.
        If OrType(OrNo) = 3 Then
            OrTw(OrNo) = 0
        Else
            If OrTw(OrNo) >= OrElev(OrNo) + OrMaxHd(OrNo) Then
                Msg = "Tailwater Elevation exceeds Maximum Headwater specified"
                MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If
        End If

        ' This first pass checks the inputs for each method and sets the expected point count; no
        ' results are touched until every check passes.
        Select Case OrMethod(OrNo)
            Case 0                                                    'Incremental Hs
                ' The increment count is held between 1 and MaxPts, and a value below 1 becomes 10
                ' rather than 1.
                If OrQIncr(OrNo) > MaxPts Then OrQIncr(OrNo) = MaxPts
                If OrQIncr(OrNo) < 1 Then OrQIncr(OrNo) = 10

                NPointsOr(OrNo) = OrQIncr(OrNo)

            Case 1                                                  'Known Q
                ' The known flow is entered in OrQMin and copied to OrQMax, which later seeds the
                ' single calculation.
                OrQMax(OrNo) = OrQMin(OrNo)

                If OrQMax(OrNo) <= 0 Then
                    Msg = "Known Q must > 0"
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Return
                Else
                    NPointsOr(OrNo) = 1
                End If
            Case 2                                          'known head
                NPointsOr(OrNo) = 1
                ' The known head is capped at the maximum head and must still reach half the
                ' opening height.
                If OrKnownD(OrNo) > OrMaxHd(OrNo) Then OrKnownD(OrNo) = OrMaxHd(OrNo)
                If OrKnownD(OrNo) < OrDia(OrNo) / InchesPerFt * 0.5 Then
                    If OrType(OrNo) = 3 Then
                        Msg = "Invalid Known Head"
                    Else
                        Msg = "Known Head must be at or above top of orifice"
                    End If
                    MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
                    Return
                End If
            Case 3                                   'Q table
                ' OrQMin starts at 100000 so that the first positive table entry below it replaces
                ' it, and zero or negative entries are ignored. If no entry is positive, all three
                ' values are reset to zero and the run stops.
                OrQMax(OrNo) = 0
                OrQMin(OrNo) = 100000

                For SharedIndex = 1 To MaxUserQs
                    If OrUserQs(SharedIndex, OrNo) > OrQMax(OrNo) Then OrQMax(OrNo) = OrUserQs(SharedIndex, OrNo)
                    If OrUserQs(SharedIndex, OrNo) < OrQMin(OrNo) And OrUserQs(SharedIndex, OrNo) > 0 Then OrQMin(OrNo) = OrUserQs(SharedIndex, OrNo)
                Next SharedIndex

                If OrQMax(OrNo) <= 0 Then
                    OrQMax(OrNo) = 0 : OrQMin(OrNo) = 0 : OrQIncr(OrNo) = 0

                    Msg = "Undefined Qs" & vbCr & "Please check Discharge Table"
                    MessageBox.Show(Msg, "Data Error", MessageBoxButton.OK)

                    Return
                End If
        End Select

        ' No early Return follows this point, so the arrow cursor is restored at the end.
        Cursor = Cursors.Wait

        ErrorCalcStop = False

        ' Slots 1..MaxPts are zeroed so that points from an earlier, longer run do not remain;
        ' slot 0 is left for the calculation to use.
        For SharedIndex = 1 To MaxPts
            OrQ(OrNo, SharedIndex) = 0 : OrHead(OrNo, SharedIndex) = 0 : OrArea(OrNo, SharedIndex) = 0 : OrVel(OrNo, SharedIndex) = 0
        Next SharedIndex

        ErrorCalcStop = False
        OrCurrentCalc(OrNo) = False
        NoOrfPts = 0
        HeadW = 0                                           'headwater from zero flow

        Select Case OrMethod(OrNo)
            Case 0                                            'range delta Hs
                NoOrfPts = 0
                HeadW = OrMaxHd(OrNo)
                ' Heads run from one increment up to the maximum in equal steps, for example a
                ' maximum of 5 with 10 increments gives 0.5, 1.0 … 5.0. The extra 0.001 lets the
                ' last step reach HeadW despite Single rounding.
                Hincrem = HeadW / OrQIncr(OrNo)

                For InitialHead = Hincrem To HeadW + 0.001 Step Hincrem
                    ' Heads below half the opening height are not computed or stored.
                    If InitialHead >= OrDia(OrNo) / InchesPerFt * 0.5 Then
                        Orifice.ComputeOrifice(InitialHead)
                        ' On failure the flag is reset for later runs, the orifice counts as
                        ' calculated only if earlier points were stored, and the loop stops with
                        ' those points kept.
                        If Not ErrorCalcStop Then
                            OrCurrentCalc(OrNo) = True

                            NoOrfPts = NoOrfPts + 1
                            OrQ(OrNo, NoOrfPts) = OrQ(OrNo, 0)
                            OrHead(OrNo, NoOrfPts) = OrHead(OrNo, 0)
                            OrArea(OrNo, NoOrfPts) = OrArea(OrNo, 0)
                            OrVel(OrNo, NoOrfPts) = OrVel(OrNo, 0)
                        Else
                            ErrorCalcStop = False

                            OrCurrentCalc(OrNo) = NoOrfPts > 0

                            NPointsOr(OrNo) = NoOrfPts

                            Exit For
                        End If
                    Else
                        NPointsOr(OrNo) -= 1
                    End If
                Next InitialHead

                ' The range is taken from the first and last stored points.
                OrQMin(OrNo) = OrQ(OrNo, 1)
                OrQMax(OrNo) = OrQ(OrNo, NoOrfPts)
            Case 1                                          'known Q

                ' The known flow goes into slot 0 and a zero head is passed; a single point is
                ' stored when the calculation succeeds.
                OrQ(OrNo, 0) = OrQMax(OrNo)
                InitialHead = 0
                NoOrfPts = 1
                Orifice.ComputeOrifice(InitialHead)
                If Not ErrorCalcStop Then
                    OrCurrentCalc(OrNo) = True
                    OrQ(OrNo, NoOrfPts) = OrQ(OrNo, 0)
                    OrHead(OrNo, NoOrfPts) = OrHead(OrNo, 0)
                    OrArea(OrNo, NoOrfPts) = OrArea(OrNo, 0)
                    OrVel(OrNo, NoOrfPts) = OrVel(OrNo, 0)
                Else
                    ErrorCalcStop = False
                    OrCurrentCalc(OrNo) = False
                End If

                OrQMin(OrNo) = OrQMax(OrNo)
                OrQIncr(OrNo) = 0
            Case 2                                              'Known Head

                ' The flow slot is cleared and the known head is passed as the starting head.
                OrQ(OrNo, 0) = 0

                InitialHead = OrKnownD(OrNo)

                NoOrfPts = 1
                Orifice.ComputeOrifice(InitialHead)
                If Not ErrorCalcStop Then
                    OrCurrentCalc(OrNo) = True
                    OrQ(OrNo, NoOrfPts) = OrQ(OrNo, 0)
                    OrHead(OrNo, NoOrfPts) = OrHead(OrNo, 0)
                    OrArea(OrNo, NoOrfPts) = OrArea(OrNo, 0)
                    OrVel(OrNo, NoOrfPts) = OrVel(OrNo, 0)
                Else
                    ErrorCalcStop = False
                    OrCurrentCalc(OrNo) = False
                End If

                ' The single result serves as both minimum and maximum, and a zero increment marks
                ' a single-point result.
                OrQMin(OrNo) = OrQ(OrNo, 1)
                OrQMax(OrNo) = OrQ(OrNo, 1)
                OrQIncr(OrNo) = 0
            Case 3                                                'table
                Dim J As Integer = 0
                NoOrfPts = 0
                InitialHead = 0
                ' J is incremented before the check, so table rows 1..MaxUserQs are visited.
                ' Non-positive rows are skipped, but the first failed calculation ends the loop.
                While J < MaxUserQs
                    Dim qTemp = OrUserQs(J + 1, OrNo)
                    J = J + 1
                    If qTemp > 0 Then
                        OrQ(OrNo, 0) = qTemp
                        Orifice.ComputeOrifice(InitialHead)
                        If Not ErrorCalcStop Then
                            OrCurrentCalc(OrNo) = True

                            NoOrfPts = NoOrfPts + 1
                            OrQ(OrNo, NoOrfPts) = OrQ(OrNo, 0)
                            OrHead(OrNo, NoOrfPts) = OrHead(OrNo, 0)
                            OrArea(OrNo, NoOrfPts) = OrArea(OrNo, 0)
                            OrVel(OrNo, NoOrfPts) = OrVel(OrNo, 0)
                        Else
                            ErrorCalcStop = False

                            OrCurrentCalc(OrNo) = NoOrfPts > 0
                            NPointsOr(OrNo) = NoOrfPts

                            Exit While
                        End If
                    End If
                End While
        End Select

        ' The final count is the number of points actually stored, which replaces any count set
        ' earlier, capped at MaxPts.
        NPointsOr(OrNo) = NoOrfPts

        If NPointsOr(OrNo) > MaxPts Then NPointsOr(OrNo) = MaxPts

        Cursor = Cursors.Arrow

        ' The grids are refreshed first, then the plot data is rebuilt before the plot is drawn.
        UpdateOrifInputGrid()
        UpdateOrifOutputGrid()
        UpdateOrPlotData(1)
        PlotDirectorOr()
    End Sub

    Private Sub btnSettingsOr_Click(sender As Object, e As RoutedEventArgs) Handles btnSettingsOr.Click
        ' The unit setting is captured before the dialog so that a change can be detected after it
        ' closes.
        Dim oldUnitStatus = GoMetric
        Dim NewSetting As New ProjectSettings

        NewSetting.ShowDialog()

        ' A unit change clears the stored IDF and precipitation file paths and starts a new
        ' project. The Return skips the per-orifice reset because the project is replaced.
        If GoMetric <> oldUnitStatus Then
            My.Settings.IDFFilePathSetting = "" : IDFFilePath = "" : IdfFilename = ""
            My.Settings.PrecipFilePathSetting = "" : PrecipFilePath = "" : PrecipFilename = ""

            NewProject()

            Msg = "Default IDF Curves have been loaded."
            MessageBox.Show(Msg, "Startup", MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If

        ' Without a unit change every orifice from 1 to Max loses its results and must be
        ' recalculated.
        For SharedIndex = 1 To Max
            NPointsOr(SharedIndex) = 0 : OrCurrentCalc(SharedIndex) = False
        Next

        UpdateOrifInputGrid()
        UpdateOrifOutputGrid()
        PlotDirectorOr()
        SetWindowTitle()
    End Sub


    Private Sub CanvasOr_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles CanvasOr.MouseDown
        Dim DtCrnr1 As String

        ' Only TextBlocks named "OrSection" or "OrProfile" switch the view, setting OrView to 1 or
        ' 0 before redrawing.
        MousePoint = Mouse.GetPosition(CanvasOr)                    'raw canvas point
        result = VisualTreeHelper.HitTest(CanvasOr, MousePoint)

        Try
            If result.VisualHit.GetType() Is GetType(TextBlock) Then
                DtCrnr1 = CStr(result.VisualHit.GetValue(FrameworkElement.NameProperty))

                Select Case DtCrnr1
                    Case "OrSection"
                        OrView = 1

                        PlotOrSec()
                    Case "OrProfile"
                        OrView = 0

                        PlotOrSec()
                End Select
            End If
        Catch
            result = Nothing
            Return
        End Try
    End Sub
#End Region

End Class
