' Shows a dialog where the user sets the x and y limits of the background map, with a fixed
' schematic diagram that explains what those limits mean. On load, the canvas is sized to its
' scroll viewer, DrawMap draws the diagram, and the text boxes are filled from the shared MapxMin,
' MapxMax, MapyMin and MapyMax values. Leaving xMaxText or yMaxText recomputes the other maximum
' through CanvasSizeRatio, so the two spans keep that ratio. OK checks that both spans are
' positive, then writes the map limits back to the shared values and closes the window. Cancel
' closes it without writing anything.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls

Public Class SetScreen
    ''' <summary>
    ''' These fields are the diagram's own coordinate space, read by XCanvas and YCanvas. DrawMap
    ''' resets them to 0–100 by 0–60 before it converts any point.
    ''' </summary>
    Private xMax As Single = 100
    Private xMin As Single = 0.0
    Private yMax As Single = 65.0
    Private yMin As Single = 0.0

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim H As Double = SystemParameters.WorkArea.Height
        Dim W As Double = SystemParameters.WorkArea.Width

        Me.WindowState = WindowState.Normal
        ' This centres the window horizontally and places its top edge at 30% of the spare
        ' work-area height.
        Me.Left = (W - Me.Width) * 0.5
        Me.Top = (H - Me.Height) * 0.3
        ' If the window is larger than the work area, either offset goes negative, so the window
        ' falls back to being centred on the screen.
        If Me.Top < 0 Or Me.Left < 0 Then Me.WindowStartupLocation = WindowStartupLocation.CenterScreen

    End Sub

    Private Sub CancelBut_Click(sender As Object, e As RoutedEventArgs) Handles CancelBut.Click
        Me.Close()
    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        ' These locals hide the fields of the same names, so checking the input leaves the
        ' diagram's coordinate space untouched.
        Dim xMax, xMin, yMax, yMin As Single
        xMax = Val(xMaxText.Text)
        xMin = Val(xMinText.Text)
        yMax = Val(yMaxText.Text)
        yMin = Val(yMinText.Text)
        Dim CanvasX As Single = xMax - xMin
        Dim CanvasY As Single = yMax - yMin
        ' Val returns 0 for text that is not numeric, so two empty or unreadable boxes give a span
        ' of 0 and are rejected here.
        If CanvasX <= 0 Then
            Msg = "Invalid xMax or xMin Coordinates"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            Exit Sub
        End If
        If CanvasY <= 0 Then
            Msg = "Invalid yMax or yMin Coordinates"
            MessageBox.Show(Msg, "Input Error", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            Exit Sub
        End If

        ' The typed yMax is not stored. MapyMax is derived from the x span and CanvasSizeRatio, so
        ' the saved limits always keep that ratio.
        MapxMax = Val(xMaxText.Text)
        MapxMin = Val(xMinText.Text)
        MapyMin = Val(yMinText.Text)
        MapyMax = MapyMin + (MapxMax - MapxMin) / CanvasSizeRatio
        Me.Close()

    End Sub

    Private Sub SetScreen_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' ActualHeight and ActualWidth are only known after layout, which is why this runs in
        ' Loaded. DrawMap's coordinate conversion needs these sizes set first.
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
        Dim xMax, xMin, yMin, yMax As Single
        xMax = Val(xMaxText.Text)
        xMin = Val(xMinText.Text)
        yMin = Val(yMinText.Text)
        ' With xMin 0, xMax 200, yMin 0 and CanvasSizeRatio 2, yMax becomes 0 + 200 / 2 = 100.
        yMax = yMin + (xMax - xMin) / CanvasSizeRatio
        yMaxText.Text = Format(yMax, UnitFormat)
        Exit Sub
    End Sub

    Private Sub yMaxText_LostFocus(sender As Object, e As RoutedEventArgs) Handles yMaxText.LostFocus
        Dim xMax, xMin, yMin, yMax As Single
        xMin = Val(xMinText.Text)
        yMin = Val(yMinText.Text)
        yMax = Val(yMaxText.Text)
        ' This is the inverse of the xMax handler: yMax 100, yMin 0, xMin 0 and ratio 2 give xMax
        ' = 0 + 100 * 2 = 200.
        xMax = xMin + (yMax - yMin) * CanvasSizeRatio
        xMaxText.Text = Format(xMax, UnitFormat)
        Exit Sub
    End Sub

    Public Sub DrawMap()
        xMax = 100.0
        xMin = 0.0
        yMax = 60
        yMin = 0.0

        Dim r As Double = 12
        Dim mySize As Size

        Dim myPath As New System.Windows.Shapes.Path
        Dim pString As String

        ' Clearing first means repeated calls redraw the diagram instead of stacking copies on the
        ' canvas.
        Canvas1.Children.Clear()
        myPath = New System.Windows.Shapes.Path
        pString = ""
        myPath.Stroke = System.Windows.Media.Brushes.DarkSlateGray
        myPath.StrokeThickness = 1
        myPath.Fill = System.Windows.Media.Brushes.WhiteSmoke

        ' The outlined rectangle runs from diagram point (5,5) to (95,55), inside the 0–100 by
        ' 0–60 space.
        X1 = XCanvas(5)
        Y1 = YCanvas(5)
        X2 = X1
        Y2 = YCanvas(55)

        ' InvariantCulture keeps a period as the decimal separator. Geometry.Parse needs this,
        ' because a comma would be read as the separator between coordinates.
        pString = pString & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        pString = pString & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        X2 = XCanvas(95)
        pString = pString & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        Y2 = Y1
        pString = pString & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        pString = pString & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

        myPath.Data = System.Windows.Media.Geometry.Parse(pString)
        Canvas1.Children.Add(myPath)

        Dim myLable As Label = New Label
        myLable.Content = "X"
        myLable.Foreground = System.Windows.Media.Brushes.DarkSlateGray
        myLable.FontFamily = New System.Windows.Media.FontFamily("Arial")
        myLable.FontSize = 14
        ' Measuring with unlimited space gives the label's DesiredSize before layout, which is
        ' used to offset the label around its anchor point.
        myLable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = myLable.DesiredSize
        Canvas.SetLeft(myLable, X1 - 0.5 * mySize.Width)
        Canvas.SetTop(myLable, Y1 - 0.5 * mySize.Height)
        Canvas1.Children.Add(myLable)

        myLable = New Label
        myLable.Content = "X"
        myLable.Foreground = System.Windows.Media.Brushes.DarkSlateGray
        myLable.FontFamily = New System.Windows.Media.FontFamily("Arial")
        myLable.FontSize = 14
        myLable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = myLable.DesiredSize
        X2 = XCanvas(95)
        Y2 = YCanvas(55)
        Canvas.SetLeft(myLable, X2 - 0.5 * mySize.Width)
        Canvas.SetTop(myLable, Y2 - 0.5 * mySize.Height)
        Canvas1.Children.Add(myLable)


        myLable = New Label
        myLable.Content = "(xMin, yMin)"
        myLable.Foreground = System.Windows.Media.Brushes.DarkSlateGray
        myLable.FontFamily = New System.Windows.Media.FontFamily("Arial")
        myLable.FontSize = 14
        myLable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = myLable.DesiredSize
        X2 = XCanvas(7)
        Y2 = YCanvas(7)
        ' A width factor of 0 and a height factor of 1 put this label to the right of and above
        ' its anchor, just inside the bottom-left corner.
        Canvas.SetLeft(myLable, X2 - 0 * mySize.Width)
        Canvas.SetTop(myLable, Y2 - 1 * mySize.Height)
        Canvas1.Children.Add(myLable)

        myLable = New Label
        myLable.Content = "(xMax, yMax)"
        myLable.Foreground = System.Windows.Media.Brushes.DarkSlateGray
        myLable.FontFamily = New System.Windows.Media.FontFamily("Arial")
        myLable.FontSize = 14
        myLable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = myLable.DesiredSize
        X2 = XCanvas(93)
        Y2 = YCanvas(53)
        Canvas.SetLeft(myLable, X2 - 1 * mySize.Width)
        Canvas.SetTop(myLable, Y2 - 0 * mySize.Height)
        Canvas1.Children.Add(myLable)

        myLable = New Label
        myLable.Content = "Background Map/Canvas"
        myLable.Foreground = System.Windows.Media.Brushes.DarkSlateGray
        myLable.FontFamily = New System.Windows.Media.FontFamily("Arial")
        myLable.FontSize = 14
        myLable.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = myLable.DesiredSize
        X2 = XCanvas(50)
        Y2 = YCanvas(30)
        Canvas.SetLeft(myLable, X2 - 0.5 * mySize.Width)
        Canvas.SetTop(myLable, Y2 - 0.5 * mySize.Height)
        Canvas1.Children.Add(myLable)

    End Sub

    Public Function XCanvas(X As Single)
        ' This maps linearly onto the canvas width. With Width 500 and the 0–100 range, X = 5
        ' gives 25.
        XCanvas = (X - xMin) * Canvas1.Width / (xMax - xMin)
    End Function

    Public Function YCanvas(Y As Single)
        ' Canvas y grows downward, so the result is flipped. With Height 300 and the 0–60 range, Y
        ' = 5 gives 300 − 25 = 275 and Y = 55 gives 25.
        YCanvas = Canvas1.Height - (Y - yMin) * Canvas1.Height / (yMax - yMin)
    End Function


End Class
