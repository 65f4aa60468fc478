Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes

''' <summary>
''' The window's side of the hydraulics: moving a section to an entered river station, adding
''' ineffective flow areas to the section shown, and drawing a culvert's base rating curve.
''' </summary>
Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Moves section SecNo to river station NewSta on the reach, between its neighbours (a
    ''' station outside them is refused), and re-derives its reach lengths.
    ''' </summary>
    Private Sub SetSectionManually(NewSta As Single)
        If SecNo < 1 Or NewSta = RiverSta(SecNo) Then Exit Sub
        If (SecNo > 1 AndAlso NewSta <= RiverSta(SecNo - 1)) OrElse (SecNo < TotSec AndAlso NewSta >= RiverSta(SecNo + 1)) Then
            Msg = "The river station must lie between the stations of the neighbouring sections."
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        RlCh(SecNo) = 0
        SetSectionAutomatically(NewSta)
        ResultsAreCurrent = False
        INeedSaved = True
    End Sub

    ''' <summary>
    ''' Gives section SecNo a left ineffective area (blocked or not, as InEffLB says) where it has
    ''' none: from its left end to the left bank station, up to the ground at that bank.
    ''' </summary>
    Private Sub AddIneffL()
        If SecNo < 1 Then Exit Sub
        SetUndoRedo("Add Ineffective Area", True)
        If StaInEffL(0, SecNo) <= 0 Or StaInEffL(1, SecNo) <= 0 Then
            Dim xs(), zs() As Double
            GetSecPts(SecNo, xs, zs)
            If xs.Length < 2 Then Exit Sub
            Dim sta As Double = BStaL(SecNo)
            If sta <= xs(0) Then sta = xs(0) + 0.25 * (xs(xs.Length - 1) - xs(0))
            StaInEffL(0, SecNo) = CSng(sta)
            StaInEffL(1, SecNo) = CSng(GroundAt(xs, zs, sta))
        End If
        ResultsAreCurrent = False
        INeedSaved = True
        PlotChSec()
    End Sub

    ''' <summary>The right-hand twin of AddIneffL: from the right bank station to the right end.</summary>
    Private Sub AddIneffR()
        If SecNo < 1 Then Exit Sub
        SetUndoRedo("Add Ineffective Area", True)
        If StaInEffR(0, SecNo) <= 0 Or StaInEffR(1, SecNo) <= 0 Then
            Dim xs(), zs() As Double
            GetSecPts(SecNo, xs, zs)
            If xs.Length < 2 Then Exit Sub
            Dim sta As Double = BStaR(SecNo)
            If sta <= 0 Or sta >= xs(xs.Length - 1) Then sta = xs(xs.Length - 1) - 0.25 * (xs(xs.Length - 1) - xs(0))
            StaInEffR(0, SecNo) = CSng(sta)
            StaInEffR(1, SecNo) = CSng(GroundAt(xs, zs, sta))
        End If
        ResultsAreCurrent = False
        INeedSaved = True
        PlotChSec()
    End Sub

    ''' <summary>
    ''' Draws the base rating curve (BaseCurveQ against BaseCurveHW, from CalcBaseCurve) of the
    ''' culvert in a w by h box at the top left of CanvasCh, headwater up, flow across.
    ''' </summary>
    Private Sub PlotCulvBaseRatingQ(w As Single, h As Single)
        Dim qMax As Single = BaseCurveQ.Max()
        Dim hwMin As Single = InvU(SecNo), hwMax As Single = BaseCurveHW.Max()
        If qMax <= 0 Or hwMax <= hwMin Then Exit Sub
        Dim frame As New Rectangle With {.Width = w, .Height = h, .Stroke = Brushes.DimGray, .StrokeThickness = 1}
        CanvasCh.Children.Add(frame)
        Dim line As New Polyline With {.Stroke = HGLBrush, .StrokeThickness = 2}
        For I As Integer = 0 To BaseCurvePts
            line.Points.Add(New Point(w * BaseCurveQ(I) / qMax, h * (1 - (BaseCurveHW(I) - hwMin) / (hwMax - hwMin))))
        Next
        CanvasCh.Children.Add(line)
        Dim cap As New Label With {.Content = "Headwater (" & UnitFeet & ") vs Flow (" & UnitQ & "), 0 - " & Format(qMax, "0"), .FontSize = 10}
        Canvas.SetTop(cap, h)
        CanvasCh.Children.Add(cap)
    End Sub

End Class
