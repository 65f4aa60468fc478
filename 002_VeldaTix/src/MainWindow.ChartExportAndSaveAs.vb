' These handlers export the chart area as an image, open pond editors for a chosen row, fill the
' composite-area and Tc fields, and run Save As. Chart export follows one of two paths: the pond
' view renders the CanvasPlPr canvas to a bitmap, and the other view passes HydroChart to
' Export.SaveImage. The composite and Tc handlers work through shared state. They set MyOrigin,
' seed TotalA and Comp from AR(HNo) and CN(HNo), and open a modal dialog. After it closes, they
' clear MyOrigin and copy TotalA, Comp or Tc(HNo) back into the text boxes.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid
Imports System.Windows.Media.Animation

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' The file type comes from the chosen name's extension, and each branch defaults differently
    ''' when it matches none: the canvas branch writes BMP and the chart branch writes PNG.
    ''' </summary>
    Private Sub C1ChartButExp_Click(sender As Object, e As RoutedEventArgs) Handles C1ChartButExp.Click
        'this proc is in MainWindow.xaml.vb because it won't extract the control names in ROutePond.xaml.vb 
        If ChartButPond.IsChecked Then
            Dim dlg As New Microsoft.Win32.SaveFileDialog()
            dlg.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"

            If dlg.ShowDialog() = True Then
                ' The bitmap takes the canvas's current actual size at 96 DPI, so one layout unit
                ' is one pixel; a 640.4 by 480 canvas gives a 640x480 image because CInt rounds.
                Dim sz As New Size(CanvasPlPr.ActualWidth, CanvasPlPr.ActualHeight)
                CanvasPlPr.Measure(sz)
                CanvasPlPr.Arrange(New Rect(sz))

                Dim CanvasBmp As New RenderTargetBitmap(CInt(sz.Width), CInt(sz.Height), 96, 96, PixelFormats.Pbgra32)
                CanvasBmp.Render(CanvasPlPr)

                ' FileMode.Create replaces any existing file of that name.
                Dim Stream As New FileStream(dlg.FileName, FileMode.Create)
                Dim BmpEnc As BitmapEncoder
                ' Only the names ending in .jpg or .png are tested here, so .bmp and any other
                ' extension fall to the BMP encoder.
                If dlg.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then
                    BmpEnc = New JpegBitmapEncoder
                ElseIf dlg.SafeFileName.EndsWith(".png", StringComparison.OrdinalIgnoreCase) Then
                    BmpEnc = New PngBitmapEncoder
                Else
                    BmpEnc = New BmpBitmapEncoder
                End If
                BmpEnc.Frames.Add(BitmapFrame.Create(CanvasBmp))
                BmpEnc.Save(Stream)
                Stream.Close()

                ' This runs only when the user confirmed the dialog; cancelling leaves the canvas
                ' visible and PlotHyd is not called.
                CanvasPlPr.Visibility = Visibility.Collapsed
                PlotHyd()
            End If
        Else

            Dim dlg As New Microsoft.Win32.SaveFileDialog()
            dlg.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"

            If dlg.ShowDialog() = True Then
                ' Using closes the stream from OpenFile even if SaveImage throws.
                Using stream = dlg.OpenFile()
                    If dlg.SafeFileName.EndsWith(".jpg", StringComparison.OrdinalIgnoreCase) Then
                        Export.SaveImage(HydroChart, stream, ImageFormat.Jpg)
                    ElseIf dlg.SafeFileName.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase) Then
                        Export.SaveImage(HydroChart, stream, ImageFormat.Bmp)
                    Else
                        Export.SaveImage(HydroChart, stream, ImageFormat.Png)
                    End If
                End Using
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rno gets the 1-based position of the selected pond before btnPond_Click runs; with nothing
    ''' selected, SelectedIndex is -1 and Rno becomes 0. Rno is left changed afterwards.
    ''' </summary>
    Private Sub PondEditBut_Click(sender As Object, e As RoutedEventArgs) Handles PondEditBut.Click
        'this proc is in MainWindow.xaml.vb because it won't extract the control names in ROutePond.xaml.vb 
        Rno = RoutePondName.SelectedIndex + 1
        btnPond_Click(sender, e)
    End Sub

    ''' <summary>
    ''' The current Rno is saved and put back once btnPond_Click returns, so editing the lower pond
    ''' does not change Rno for later code.
    ''' </summary>
    Private Sub PondIntEditBut_Click(sender As Object, e As RoutedEventArgs) Handles PondIntEditBut.Click
        'this proc is in MainWindow.xaml.vb because it won't extract the control names in ROutePond.xaml.vb 
        Dim ResRno As Integer = Rno
        Rno = RouteLowPondName.SelectedIndex + 1
        btnPond_Click(sender, e)
        Rno = ResRno
    End Sub

    ''' <summary>
    ''' The dialog reads MyOrigin while open, so it is set before ShowDialog and cleared after.
    ''' </summary>
    Private Sub ratbutcomp_Click(sender As Object, e As RoutedEventArgs) Handles ratbutcomp.Click
        'this proc is in MainWindow.xaml.vb because it won't extract the control names in ROutePond.xaml.vb 

        TotalA = AR(HNo)
        Comp = CN(HNo)
        MyOrigin = "Rational"
        Dim dlg As New CompositeCoefficientDialog

        dlg.ShowDialog()
        MyOrigin = ""

        ' Values of zero or less leave the box text unchanged; "0.0##" keeps one to three
        ' decimals, so 12.5 shows as "12.5" and 3.14159 as "3.142".
        If TotalA > 0 Then ratda.Text = Format(TotalA, "0.0##")
        If Comp > 0 Then RationalCoefficient.Text = Format(Comp, "0.00")
        ratda.IsEnabled = True
        RationalCoefficient.IsEnabled = True
        ' Both fields are enabled first, then any single slot up to MaxComposite with a positive
        ' area and a positive CompCN value locks them.
        For X = 1 To MaxComposite
            If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then  'determine if Pond/sub-basin/Reach contains composite area, if so then lock text fields
                ratda.IsEnabled = False
                RationalCoefficient.IsEnabled = False
            End If
        Next

        ' Focus goes to the area box when TotalA is zero; the other two branches both go to rattc.
        If TotalA = 0 Then
            ratda.Focus()

        ElseIf Comp = 0 Then
            rattc.Focus()
        Else
            rattc.Focus()
        End If

    End Sub

    ''' <summary>
    ''' This follows the same steps as the rational handler, but writes to the malcom fields and
    ''' uses "Malcom" as the origin.
    ''' </summary>
    Private Sub MalcombutComp_Click(sender As Object, e As RoutedEventArgs) Handles MalcombutComp.Click
        'this proc is in MainWindow.xaml.vb because it won't extract the control names in ROutePond.xaml.vb 

        TotalA = AR(HNo)
        Comp = CN(HNo)

        MyOrigin = "Malcom"
        Dim dlg As New CompositeCoefficientDialog

        dlg.ShowDialog()
        MyOrigin = ""
        If TotalA > 0 Then malcomda.Text = Format(TotalA, "0.0##")
        If Comp > 0 Then malcomc.Text = Format(Comp, "0.00")
        malcomda.IsEnabled = True
        malcomc.IsEnabled = True
        For X = 1 To MaxComposite
            If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then  'determine if Pond/sub-basin/Reach contains composite area, if so then lock text fields
                malcomda.IsEnabled = False
                malcomc.IsEnabled = False
            End If
        Next

        ' Both non-zero-area branches focus malcomc.
        If TotalA = 0 Then
            malcomda.Focus()

        ElseIf Comp = 0 Then
            malcomc.Focus()
        Else
            malcomc.Focus()
        End If
    End Sub

    ''' <summary>
    ''' This follows the same pattern for the SCS fields; unlike the other two, a complete entry
    ''' moves focus on to ScsTc.
    ''' </summary>
    Private Sub SCSbutComp_Click(sender As Object, e As RoutedEventArgs) Handles SCSbutComp.Click
        'this proc is in MainWindow.xaml.vb because it won't extract the control names in ROutePond.xaml.vb 
        TotalA = AR(HNo)
        Comp = CN(HNo)

        MyOrigin = "SCS"
        Dim dlg As New CompositeCoefficientDialog

        dlg.ShowDialog()
        MyOrigin = ""
        If TotalA > 0 Then ScsDrainageArea.Text = Format(TotalA, "0.0##")
        If Comp > 0 Then ScsCurveNumber.Text = Format(Comp, "0.00")
        ScsDrainageArea.IsEnabled = True
        ScsCurveNumber.IsEnabled = True
        For X = 1 To MaxComposite
            If CompA(HNo, X) > 0 And CompCN(HNo, X) > 0 Then  'determine if Pond/sub-basin/Reach contains composite area, if so then lock text fields
                ScsDrainageArea.IsEnabled = False
                ScsCurveNumber.IsEnabled = False
            End If
        Next

        If TotalA = 0 Then
            ScsDrainageArea.Focus()

        ElseIf Comp = 0 Then
            ScsCurveNumber.Focus()
        Else
            ScsTc.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The method is the text of the selected ComboBoxItem. "FAA" opens nothing but still refreshes
    ''' rattc, and any other text exits without touching it.
    ''' </summary>
    Private Sub ratbuttc_Click(sender As Object, e As RoutedEventArgs) Handles ratbuttc.Click
        'this proc is in MainWindow.xaml.vb because it won't extract the control names in ROutePond.xaml.vb 

        Dim myTcMethod As String = CType(rattcmethod.SelectedItem, ComboBoxItem).Content.ToString
        Select Case myTcMethod
            Case "TR55"
                MyOrigin = "Rat"
                Dim dlg As New TR55
                dlg.ShowDialog()
                MyOrigin = ""

            Case "FAA"

            Case Else
                Exit Sub
        End Select

        ' "##0" rounds to a whole number, so 12.6 shows as "13".
        rattc.Text = Format(Tc(HNo), "##0")

    End Sub

    ''' <summary>
    ''' "Lag" and "Kirpich" open the same LagTc dialog and differ only in the MyOrigin value it
    ''' sees.
    ''' </summary>
    Private Sub scsbuttc_Click(sender As Object, e As RoutedEventArgs) Handles scsbuttc.Click
        'this proc is in MainWindow.xaml.vb because it won't extract the control names in ROutePond.xaml.vb 
        Dim myTcMethod As String = CType(scstcmethod.SelectedItem, ComboBoxItem).Content.ToString
        Select Case myTcMethod
            Case "TR55"
                MyOrigin = "SCS"
                Dim dlg As New TR55
                dlg.ShowDialog()
                MyOrigin = ""

            Case "Lag"
                MyOrigin = "Lag"
                Dim dlg As New LagTc
                dlg.ShowDialog()
                MyOrigin = ""

            Case "Kirpich"
                MyOrigin = "Kirpich"
                Dim dlg As New LagTc
                dlg.ShowDialog()
                MyOrigin = ""

            Case Else
                Exit Sub
        End Select

        ScsTc.Text = Format(Tc(HNo), "0.00")

    End Sub

    ''' <summary>
    ''' An unregistered copy shows the Register dialog and then returns without saving, whatever
    ''' that dialog's outcome.
    ''' </summary>
    Private Sub MenuSaveAs_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveAs.Click

        If My.Settings.IsReg = False Then
            Dim dlg As New Register
            dlg.ShowDialog()
            Exit Sub
        End If

        SaveDialog()

    End Sub
    ''' <summary>
    ''' This is public so other code can start Save As without the registration check.
    ''' </summary>
    Public Sub SaveDialog()

        '****** SAVE AS FEATURE *******

        Dim SFD As New Microsoft.Win32.SaveFileDialog

        SFD.DefaultExt = ".hys"
        SFD.Filter = "VeldaTix file (.hys)|*.hys"
        SFD.FileName = HysFilename
        ' ShowDialog returns a nullable Boolean, so the comparison with True fails both for False
        ' and for Nothing.
        Dim result? As Boolean = SFD.ShowDialog()

        If result = True Then
            Dim myFilename As String = SFD.FileName
            ' HysFilename keeps only the name and HysFilePath keeps the full path; both are set
            ' before SaveProjectFileNew runs.
            HysFilename = System.IO.Path.GetFileName(SFD.FileName)
            HysFilePath = SFD.FileName
            SaveProjectFileNew()
        End If


    End Sub


End Class
