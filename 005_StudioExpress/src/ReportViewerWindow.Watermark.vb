' Adds a rotated gray "TRIAL VERSION" label to a report canvas when the registration setting is
' off, placing it from the window's margins and grid spacing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class ReportViewerWindow
    Inherits Window


    Public Sub AddWatermark(canvas As Canvas)
        ' Registered installs skip this, so the canvas is left unchanged.
        If Not My.Settings.IsReg Then
            Dim myLabel As New Label()
            myLabel.Foreground = Brushes.Gray
            myLabel.Opacity = 0.6
            myLabel.FontFamily = New FontFamily("Arial Bold")
            ' 1.5 * 88 gives a 132-unit font.
            myLabel.FontSize = 1.5 * 88
            myLabel.Content = "TRIAL VERSION"
            myLabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            ' Negative angle turns the label counterclockwise around its top-left corner.
            myLabel.RenderTransform = New RotateTransform(-52)
            ' The label sits 36 grid steps below the top margin and one step left of the left
            ' margin.
            System.Windows.Controls.Canvas.SetTop(myLabel, MarginT + 36 * _gridSpacing)
            System.Windows.Controls.Canvas.SetLeft(myLabel, MarginL - 1 * _gridSpacing)
            canvas.Children.Add(myLabel)
        End If
    End Sub

    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Me.ReportViewer = Me
        Me.documentViewer1 = New DocumentViewer()
        Me.Content = Me.documentViewer1
    End Sub
End Class
