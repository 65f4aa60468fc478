' Stand-in for the outside assembly C1.WPF.C1Chart.Extended.4 (not served): saving a chart
' as an image, done through WPF (RenderTargetBitmap and the encoder of the format).
Imports System.IO
Imports System.Runtime.CompilerServices
Imports C1.WPF.C1Chart

Namespace C1.WPF.C1Chart.Extended

    Public Enum ImageFormat
        Bmp
        Png
        Jpeg
        Jpg
    End Enum

    Public Module Export

        ''' <summary>Renders the chart as it stands on screen and writes it to the stream.</summary>
        <Extension>
        Public Sub SaveImage(chart As C1Chart, stream As Stream, format As ImageFormat)
            Dim w = Math.Max(1, CInt(Math.Ceiling(chart.ActualWidth)))
            Dim h = Math.Max(1, CInt(Math.Ceiling(chart.ActualHeight)))
            Dim bmp As New RenderTargetBitmap(w, h, 96, 96, PixelFormats.Pbgra32)
            ' A white sheet under the chart, since JPEG and BMP keep no transparency.
            Dim sheet As New DrawingVisual
            Using dc = sheet.RenderOpen()
                dc.DrawRectangle(Brushes.White, Nothing, New Rect(0, 0, w, h))
                dc.DrawRectangle(New VisualBrush(chart), Nothing, New Rect(0, 0, w, h))
            End Using
            bmp.Render(sheet)
            Dim encoder As BitmapEncoder
            Select Case format
                Case ImageFormat.Bmp : encoder = New BmpBitmapEncoder
                Case ImageFormat.Png : encoder = New PngBitmapEncoder
                Case Else : encoder = New JpegBitmapEncoder
            End Select
            encoder.Frames.Add(BitmapFrame.Create(bmp))
            encoder.Save(stream)
        End Sub

    End Module

    ''' <summary>A content area that pops up over the page.</summary>
    Public Class C1PopupControl
        Inherits ContentControl
    End Class

End Namespace
