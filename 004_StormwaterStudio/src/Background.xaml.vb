' Dialog window that lets the user set the map's world-coordinate extents, with a sketch showing
' which rectangle corners those extents mean. On load the canvas is sized to its scroll viewer,
' DrawMap draws the sketch through XCanvas and YCanvas, and the four text boxes are filled from
' the current MapxMin, MapxMax, MapyMin and MapyMax. The two LostFocus handlers keep the typed
' extents at the ratio given by CanvasSizeRatio. OkBut_Click checks the ranges and writes them
' back to the shared map values before closing.
Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.Globalization

Public Class Background
    ''' <summary>
    ''' Diagram coordinate range used only by XCanvas and YCanvas; DrawMap resets it to 0..100 by
    ''' 0..60 before drawing.
    ''' </summary>
    Dim xMax As Single = 100
    Dim xMin As Single = 0
    Dim yMax As Single = 65
    Dim yMin As Single = 0

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Dim ScreenH, ScreenW As Double
        ScreenH = Windows.SystemParameters.WorkArea.Height
        ScreenW = Windows.SystemParameters.WorkArea.Width
        Me.WindowState = System.Windows.WindowState.Normal

        ' Centres the window horizontally and puts its top at 30% of the free vertical space. If
        ' the window is larger than the work area, an offset goes negative and centring on the
        ' screen is used instead.
        Me.Left = (ScreenW - Me.Width) / 2
        Me.Top = (ScreenH - Me.Height) * 0.3
        If Me.Top < 0 Or Me.Left < 0 Then
            Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
        End If
    End Sub
    Private Sub CancelBut_Click(sender As Object, e As RoutedEventArgs) Handles CancelBut.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Draws a fixed sketch in diagram units rather than real map data: a rectangle from (5,5) to
    ''' (95,55), "X" marks on two opposite corners, corner captions and a title.
    ''' </summary>
    Sub DrawMap()
        xMax = 100
        xMin = 0
        yMax = 60
        yMin = 0
        Dim X, FontSize As Double
        Dim LabelX As System.Windows.Controls.Label
        Dim labelSize As Windows.Size
        FontSize = 12
        Dim sp As New Path
        Dim StrConvert As String
        ' Clearing first means repeated calls redraw the sketch instead of stacking copies.
        Canvas1.Children.Clear()
        sp = New Path
        StrConvert = ""
        sp.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        sp.StrokeThickness = 1
        sp.Fill = System.Windows.Media.Brushes.WhiteSmoke
        CurrentX = XCanvas(5)
        CurrentY = YCanvas(5)
        EndX = CurrentX
        EndY = YCanvas(55)
        ' Builds a path string in mini-language form: M to the lower-left corner, then L to the
        ' upper-left, upper-right and lower-right corners and back to the start. InvariantCulture
        ' keeps the decimal point a period so Geometry.Parse does not misread numbers in locales
        ' that use a comma.
        StrConvert = StrConvert & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        StrConvert = StrConvert & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndX = XCanvas(95)
        StrConvert = StrConvert & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        EndY = CurrentY
        StrConvert = StrConvert & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)
        StrConvert = StrConvert & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)
        sp.Data = System.Windows.Media.Geometry.Parse(StrConvert)
        Canvas1.Children.Add(sp)


        LabelX = New System.Windows.Controls.Label
        LabelX.Content = "X"
        LabelX.Foreground = System.Windows.Media.Brushes.DarkSlateGray
        LabelX.FontFamily = New Windows.Media.FontFamily("Arial")
        LabelX.FontSize = 14
        ' Measuring against unlimited space fills DesiredSize before layout runs, so the label can
        ' be centred on the corner point.
        LabelX.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSize = LabelX.DesiredSize
        Canvas.SetLeft(LabelX, CurrentX - 0.5 * labelSize.Width)
        Canvas.SetTop(LabelX, CurrentY - 0.5 * labelSize.Height)
        Canvas1.Children.Add(LabelX)
        LabelX = New System.Windows.Controls.Label
        LabelX.Content = "X"
        LabelX.Foreground = System.Windows.Media.Brushes.DarkSlateGray
        LabelX.FontFamily = New Windows.Media.FontFamily("Arial")
        LabelX.FontSize = 14
        LabelX.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSize = LabelX.DesiredSize
        EndX = XCanvas(95)
        EndY = YCanvas(55)
        Canvas.SetLeft(LabelX, EndX - 0.5 * labelSize.Width)
        Canvas.SetTop(LabelX, EndY - 0.5 * labelSize.Height)
        Canvas1.Children.Add(LabelX)
        LabelX = New System.Windows.Controls.Label
        LabelX.Content = "(xMin, yMin)"
        LabelX.Foreground = System.Windows.Media.Brushes.DarkSlateGray
        LabelX.FontFamily = New Windows.Media.FontFamily("Arial")
        LabelX.FontSize = 14
        LabelX.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSize = LabelX.DesiredSize
        EndX = XCanvas(7)
        EndY = YCanvas(7)
        ' Offsets of 0 width and 1 height put the caption's bottom-left at diagram (7,7), just
        ' inside the lower-left corner.
        Canvas.SetLeft(LabelX, EndX - 0 * labelSize.Width)
        Canvas.SetTop(LabelX, EndY - 1 * labelSize.Height)
        Canvas1.Children.Add(LabelX)
        LabelX = New System.Windows.Controls.Label
        LabelX.Content = "(xMax, yMax)"
        LabelX.Foreground = System.Windows.Media.Brushes.DarkSlateGray
        LabelX.FontFamily = New Windows.Media.FontFamily("Arial")
        LabelX.FontSize = 14
        LabelX.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSize = LabelX.DesiredSize
        EndX = XCanvas(93)
        EndY = YCanvas(53)
        ' Offsets of 1 width and 0 height put the caption's top-right at (93,53), just inside the
        ' upper-right corner.
        Canvas.SetLeft(LabelX, EndX - 1 * labelSize.Width)
        Canvas.SetTop(LabelX, EndY - 0 * labelSize.Height)
        Canvas1.Children.Add(LabelX)
        LabelX = New System.Windows.Controls.Label
        LabelX.Content = "Background Map/Canvas"
        LabelX.Foreground = System.Windows.Media.Brushes.DarkSlateGray
        LabelX.FontFamily = New Windows.Media.FontFamily("Arial")
        LabelX.FontSize = 14
        LabelX.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        labelSize = LabelX.DesiredSize
        EndX = XCanvas(50)
        EndY = YCanvas(30)
        Canvas.SetLeft(LabelX, EndX - 0.5 * labelSize.Width)
        Canvas.SetTop(LabelX, EndY - 0.5 * labelSize.Height)
        Canvas1.Children.Add(LabelX)
    End Sub
    ''' <summary>
    ''' Linear map from diagram units to canvas pixels. For example, with a 500-pixel-wide canvas,
    ''' X=5 gives 5*500/100=25.
    ''' </summary>
    Function XCanvas(X As Single)
        Return (X - xMin) * Canvas1.Width / (xMax - xMin)
    End Function
    ''' <summary>
    ''' Flips Y because canvas Y grows downward. For example, with a 300-pixel-high canvas, Y=5
    ''' gives 300-5*300/60=275, near the bottom.
    ''' </summary>
    Function YCanvas(Y As Single)
        Return Canvas1.Height - (Y - yMin) * Canvas1.Height / (yMax - yMin)
    End Function

    Private Sub Background_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The canvas takes the scroll viewer's rendered size, which is only known once loading is
        ' complete, so drawing waits until this point.
        Canvas1.Height = ScrollViewer1.ActualHeight
        Canvas1.Width = ScrollViewer1.ActualWidth
        DrawMap()

        xMinText.Text = Format(MapxMin, UnitFormat)
        xMaxText.Text = Format(MapxMax, UnitFormat)
        yMinText.Text = Format(MapyMin, UnitFormat)
        yMaxText.Text = Format(MapyMax, UnitFormat)
        xMinText.Focus()
    End Sub

    Private Sub xMaxText_LostFocus(sender As Object, e As RoutedEventArgs) Handles xMaxText.LostFocus
        Dim xMaximum, xMinimum, yMinimum, yMaximum As Single
        xMaximum = Val(xMaxText.Text)
        xMinimum = Val(xMinText.Text)
        yMinimum = Val(yMinText.Text)

        ' Derives yMax so the height keeps the canvas ratio. For example, with xMin 0, xMax 200,
        ' yMin 0 and a ratio of 2, yMax becomes 100. Val turns non-numeric text into 0.
        yMaximum = yMinimum + (xMaximum - xMinimum) / CanvasSizeRatio
        yMaxText.Text = Format(yMaximum, UnitFormat)
    End Sub
    Private Sub yMaxText_LostFocus(sender As Object, e As RoutedEventArgs) Handles yMaxText.LostFocus
        Dim xMaximum, xMinimum, yMinimum, yMaximum As Single
        xMinimum = Val(xMinText.Text)
        yMinimum = Val(yMinText.Text)
        yMaximum = Val(yMaxText.Text)

        ' Inverse of the xMax handler: with yMin 0, yMax 100 and a ratio of 2, xMax becomes 200.
        xMaximum = xMinimum + (yMaximum - yMinimum) * CanvasSizeRatio
        xMaxText.Text = Format(xMaximum, UnitFormat)
    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        Dim xMaximum, xMinimum, yMinimum, yMaximum As Single
        Dim yRange, xRange As Single
        xMaximum = Val(xMaxText.Text)
        xMinimum = Val(xMinText.Text)
        yMaximum = Val(yMaxText.Text)
        yMinimum = Val(yMinText.Text)
        xRange = xMaximum - xMinimum
        yRange = yMaximum - yMinimum
        ' A zero or negative range shows a message and leaves the dialog open without changing the
        ' stored extents.
        If xRange <= 0 Then
            Msg = "Invalid xMax or xMin Coordinates"
            System.Windows.MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            Exit Sub
        End If
        If yRange <= 0 Then
            Msg = "Invalid yMax or yMin Coordinates"
            System.Windows.MessageBox.Show(Msg, "Input Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            Exit Sub
        End If
        MapxMax = Val(xMaxText.Text)
        MapxMin = Val(xMinText.Text)
        MapyMin = Val(yMinText.Text)
        ' MapyMax is recomputed from the x range and the ratio, so the yMax box only takes part in
        ' validation.
        MapyMax = MapyMin + (MapxMax - MapxMin) / CanvasSizeRatio
        Me.Close()
    End Sub

End Class
