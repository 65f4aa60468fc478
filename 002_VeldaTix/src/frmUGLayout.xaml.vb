Imports System.Math
Imports System.IO
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region "Variables"

    Private SectionView As Boolean

    Private xMaxC As Double
    Private xMinC As Double
    Private yMaxC As Double
    Private yMinC As Double

#End Region

    Private Sub DrawUGLayout()
        Dim lbl As New Label
        Dim lblsize As Size
        lblsize = New Size 'init Size
        Dim fsize As Double = 12
        Dim ChLen As Single
        Dim BedLen As Single
        Dim ChWid As Single
        Dim BedWid As Single
        Dim BedEL As Single
        Dim ChEL As Single

        Dim xloc As Single
        Dim yloc As Single

        ChLen = 0
        BedLen = 0
        ChWid = 0
        BedWid = 0
        BedEL = 0
        ChEL = 0

        ' The canvas is cleared before the validity test, so an invalid design leaves it empty.
        CanvasUGL.Children.Clear()
        Dim ar As Single = CSng(CanvasUGL.Width / CanvasUGL.Height)

        'test for valid design
        If UGRows(Rno) = 0 Or Nb(Rno) = 0 Then Exit Sub

        'base calcs
        BedWid = 0
        ' Side clearance, span and spacing are in inches; UGLength is already in feet. Example:
        ' sides 12, 3 rows of span 51, spacing 6 gives 24 + 153 + 12 = 189 in before conversion.
        BedWid = (UGSides(Rno) * 2 + UGRows(Rno) * UGSpan(Rno) + (UGRows(Rno) - 1) * UGSpacing(Rno)) / InchesPerFt
        ChWid = BedWid
        ChLen = 0
        ' Nb / UGRows gives chambers per row along the length; any fraction becomes one extra,
        ' narrower column. Example: 10 chambers in 3 rows gives 3.333, so 3 full columns plus a
        ' column holding 0.333 × 3 = 1 chamber.
        Dim RowsDbl As Single = Nb(Rno) / UGRows(Rno)
        Dim RowsTot As Single = RowsDbl
        Dim RowsInt As Integer = CInt(Math.Truncate(RowsDbl))
        Dim RowPartial As Single = RowsDbl - RowsInt
        RowsDbl = RowsInt
        RowsTot = RowsInt
        If RowPartial > 0 Then
            RowsTot = RowsDbl + 1
            ' This is the width of the partial last column only. The shell is L-shaped: it is
            ' BedWid wide up to BedLen, then ChWid wide up to ChLen.
            ChWid = (UGSides(Rno) * 2 + RowPartial * UGRows(Rno) * UGSpan(Rno) + (RowPartial * UGRows(Rno) - 1) * UGSpacing(Rno)) / InchesPerFt
        End If
        BedLen = RowsDbl * UGLength(Rno) + (2 * UGEnds(Rno) + 2 * EndCapLen) / InchesPerFt
        ChLen = RowsTot * UGLength(Rno) + (2 * UGEnds(Rno) + 2 * EndCapLen) / InchesPerFt

        ' While editing, the previous bounds are kept so that the drawing does not rescale as
        ' values change.
        If IsEditingUGLay = False Then   'initialize coordinate space for drawing underground layout
            'set boundary values around the layout
            xMaxC = 0 + 1.1 * ChLen
            xMinC = 0 - 0.1 * ChLen
            yMinC = 0 - 0.2 * BedWid
            yMaxC = 0 + 1.25 * BedWid

            'preserve canvas aspect ratio
            If (xMaxC - xMinC) / ar >= yMaxC - yMinC Then
                Dim ystretch As Single = CSng(yMaxC - yMinC)
                Dim xstretch As Single = CSng((xMaxC - xMinC) / ar)
                yMaxC += (xstretch - ystretch) * 0.5
                yMinC -= (xstretch - ystretch) * 0.5
            Else
                Dim xstretch As Single = CSng(xMaxC - xMinC)
                Dim ystretch As Single = CSng((yMaxC - yMinC) * ar)
                xMaxC += (ystretch - xstretch) * 0.5
                xMinC -= (ystretch - xstretch) * 0.5
            End If
        End If

        '/*Shell Boundary*/'
        Dim pth As New System.Windows.Shapes.Path
        pth.ToolTip = "Stone Encasement"
        sData = ""
        pth.Fill = System.Windows.Media.Brushes.DarkGray
        ' UGVoids is a percentage; 40 gives an opacity of 0.6.
        pth.Opacity = 1.0 - UGVoids(Rno) * 0.01
        X1 = XCanvasUGL(0)
        Y1 = YCanvasUGL(0)
        X2 = X1
        Y2 = YCanvasUGL(BedWid)
        sData = " M " & X1 & "," & Y1
        sData &= " L " & X2 & "," & Y2
        xloc = X1
        yloc = CSng(Y2 + (Y1 - Y2) * 0.5)
        X2 = XCanvasUGL(ChLen)
        sData &= " L " & X2 & "," & Y2
        Dim xlocmid, yfootlocmid As Single   'use these later for dimension labels
        xlocmid = CSng(X1 + (X2 - X1) * 0.5)
        yfootlocmid = Y2
        Y2 = YCanvasUGL(BedWid - ChWid)
        sData &= " L " & X2 & "," & Y2
        X2 = XCanvasUGL(BedLen)
        sData &= " L " & X2 & "," & Y2
        Y2 = Y1
        sData &= " L " & X2 & "," & Y2
        sData &= " L " & X1 & "," & Y1
        pth.Data = Geometry.Parse(sData)
        CanvasUGL.Children.Add(pth)

        ' The outline is a second path on the same data so that the border stays fully opaque
        ' while the fill above fades with the void ratio.
        pth = New System.Windows.Shapes.Path
        pth.Stroke = Brushes.Gray
        pth.StrokeThickness = 2
        pth.Data = Geometry.Parse(sData)
        CanvasUGL.Children.Add(pth)

        'define Foreground Brush
        GetChamberBrush(UGModel(Rno))

        '/*End Caps*/'
        Dim pthCap As New System.Windows.Shapes.Path
        Dim nCaps As Integer = 0
        Dim CapLen As Single = EndCapLen / InchesPerFt
        If CapLen > 0 Then
            Dim CapHt As Single = UGSpan(Rno) / InchesPerFt
            ' The ellipse is two cap lengths wide and its left edge sits at the joint. This
            ' centres it on where the chamber begins, one cap length further on.
            Dim CapWid As Single = CapLen * 2

            Dim Ellarc As New System.Windows.Shapes.Ellipse
            Dim rows As Integer = CInt(RowsTot)
            For X = 0 To rows
                ' Inner Exit For only leaves the row loop, so the count is checked again here. The
                ' cap limit is Nb + UGRows, one per chamber plus one extra per row.
                If nCaps >= Nb(Rno) + UGRows(Rno) Then Exit For
                For Y = 0 To UGRows(Rno) - 1
                    Ellarc = New System.Windows.Shapes.Ellipse
                    Ellarc.ToolTip = "End Cap"
                    Ellarc.Fill = EndCapBrush
                    Ellarc.Stroke = CapBdrColor
                    Ellarc.StrokeThickness = 2
                    Y1 = YCanvasUGL(BedWid - UGSides(Rno) / InchesPerFt - Y * (UGSpan(Rno) + UGSpacing(Rno)) / InchesPerFt)
                    X1 = XCanvasUGL(0 + UGEnds(Rno) / InchesPerFt + X * UGLength(Rno))
                    Ellarc.Width = CapWid * CanvasUGL.Width / (xMaxC - xMinC)
                    ' The height grows by the stroke and the top moves up by half of it, centring
                    ' the outline on the row's span.
                    Ellarc.Height = CapHt * CanvasUGL.Height / (yMaxC - yMinC) + Ellarc.StrokeThickness
                    Canvas.SetLeft(Ellarc, X1)
                    Canvas.SetTop(Ellarc, Y1 - Ellarc.StrokeThickness * 0.5)
                    CanvasUGL.Children.Add(Ellarc)
                    nCaps += 1
                    If nCaps >= Nb(Rno) + UGRows(Rno) Then Exit For
                Next
            Next
        End If

        '/*Chambers*/'
        Dim rows2 As Integer = CInt(RowsTot - 1)
        nCaps = 0
        For X = 0 To rows2
            ' Chambers fill each column starting from the row at the BedWid edge. A partial last
            ' column therefore lands in the ChWid strip the shell path leaves on that side.
            If nCaps >= Nb(Rno) Then Exit For
            For Y = 0 To UGRows(Rno) - 1
                pthCap = New System.Windows.Shapes.Path
                pthCap.ToolTip = "Chamber"
                sData = ""
                pthCap.Fill = ChamberBrush
                pthCap.Stroke = BdrColor
                pthCap.StrokeThickness = 2
                Y1 = YCanvasUGL(BedWid - UGSides(Rno) / InchesPerFt - Y * (UGSpan(Rno) + UGSpacing(Rno)) / InchesPerFt)
                X1 = XCanvasUGL(0 + UGEnds(Rno) / InchesPerFt + X * UGLength(Rno) + CapLen)
                sData = " M " & X1 & "," & Y1
                Y2 = YCanvasUGL(BedWid - UGSides(Rno) / InchesPerFt - Y * (UGSpan(Rno) + UGSpacing(Rno)) / InchesPerFt - UGSpan(Rno) / InchesPerFt)
                X2 = X1
                sData &= " L " & X2 & "," & Y2
                ' Each chamber runs from one cap offset to the next, so it is exactly UGLength
                ' long.
                X2 = XCanvasUGL(0 + UGEnds(Rno) / InchesPerFt + (X + 1) * UGLength(Rno) + 1 * CapLen)
                sData &= " L " & X2 & "," & Y2
                Y2 = Y1
                sData &= " L " & X2 & "," & Y2
                sData &= " L " & X1 & "," & Y1
                pthCap.Data = Geometry.Parse(sData)
                CanvasUGL.Children.Add(pthCap)
                nCaps += 1
                If nCaps >= Nb(Rno) Then Exit For
            Next
        Next

        '/*Labels*/'
        lbl = New Label
        lbl.Content = Format(BedWid, UnitFormat) & " " & UnitFeet
        lbl.Foreground = System.Windows.Media.Brushes.Black
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = fsize
        lbl.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
        lblsize = lbl.DesiredSize
        Canvas.SetLeft(lbl, xloc - 0.5 * lblsize.Width)
        Canvas.SetTop(lbl, yloc + 1.0 * lblsize.Height)
        lbl.RenderTransformOrigin = New Point(0, 0)
        ' The rotation is set after Measure, so DesiredSize is the unrotated size.
        lbl.RenderTransform = New System.Windows.Media.RotateTransform(-90)
        CanvasUGL.Children.Add(lbl)

        lbl = New Label
        lbl.Content = Format(ChLen, UnitFormat) & " " & UnitFeet
        lbl.Foreground = System.Windows.Media.Brushes.Black
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = fsize
        lbl.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
        lblsize = lbl.DesiredSize
        Canvas.SetLeft(lbl, xlocmid - 0.5 * lblsize.Width)
        Canvas.SetTop(lbl, yfootlocmid - 1.0 * lblsize.Height)
        CanvasUGL.Children.Add(lbl)

        lbl = New Label
        lbl.Content = Rv(Rno) & " - " & ChChartTitle
        lbl.Foreground = System.Windows.Media.Brushes.Gray
        lbl.FontFamily = New FontFamily("Arial Bold")
        lbl.FontSize = fsize * 2
        lbl.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
        lblsize = lbl.DesiredSize
        X1 = CanvasUGL.Width * 0.5 - lblsize.Width * 0.5
        Y1 = 0.025 * CanvasUGL.Height
        Canvas.SetLeft(lbl, X1)
        Canvas.SetTop(lbl, Y1)
        CanvasUGL.Children.Add(lbl)

        lbl = New Label
        lbl.Content = Nb(Rno).ToString + " Chambers, " + UGRows(Rno).ToString + " Rows @ " + Format(UGSpan(Rno) + UGSpacing(Rno), "0.#") + "-" + UnitIn + " o.c."
        If EndCapLen > 0 Then
            Select Case UGModel(Rno)
                ' Models 20 to 22 leave the endcap count out of the text.
                Case 20 To 22
                Case Else
                    ' This counts two per row, not the number of ellipses drawn.
                    lbl.Content &= ", " & (UGRows(Rno) * 2).ToString & " Endcaps"
            End Select
        End If
        lbl.Content &= ", Total Storage = " & Format(TotChStorage(Rno), FormatVol(TotChStorage(Rno))) & " " & UnitVol
        lbl.Foreground = System.Windows.Media.Brushes.Gray
        lbl.FontFamily = New FontFamily("Arial")
        lbl.FontSize = fsize * 1.5
        lbl.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
        ' This uses the title's size because lblsize is not reassigned until the next line.
        Y1 += lblsize.Height * 1.15
        lblsize = lbl.DesiredSize
        X1 = CanvasUGL.Width * 0.5 - lblsize.Width * 0.5
        Canvas.SetLeft(lbl, X1)
        Canvas.SetTop(lbl, Y1)
        CanvasUGL.Children.Add(lbl)

        lbl = New Label
        lbl.Content = "*Total Storage includes stone encasement, chambers & applicable endcaps. Plan layout for hydraulic design only. Not for construction."
        lbl.Foreground = System.Windows.Media.Brushes.Gray
        lbl.FontFamily = New FontFamily("Arial Italic")
        lbl.FontSize = 11
        lbl.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
        lblsize = lbl.DesiredSize
        Y1 = 0.99 * CanvasUGL.Height - lblsize.Height
        X1 = CanvasUGL.Width * 0.005
        Canvas.SetLeft(lbl, X1)
        Canvas.SetTop(lbl, Y1)
        CanvasUGL.Children.Add(lbl)

        '/*Plan vs Section Selection*/'
        Dim TB As New TextBlock
        TB.Text = "Plan"
        TB.Name = "Plan"
        TB.Cursor = Cursors.Hand
        TB.IsHitTestVisible = True
        ' The active view is shown in the lighter gray.
        If SectionView Then TB.Foreground = Brushes.DarkGray Else TB.Foreground = System.Windows.Media.Brushes.LightGray
        TB.FontFamily = New FontFamily("Arial Bold")
        TB.FontSize = fsize * 1.5
        TB.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
        lblsize = TB.DesiredSize
        X1 = CanvasUGL.Width * 0.5
        Y1 = CanvasUGL.Height * 0.9
        Canvas.SetLeft(TB, X1 - 1.2 * lblsize.Width)
        Canvas.SetTop(TB, Y1)
        CanvasUGL.Children.Add(TB)

        TB = New TextBlock
        TB.Text = "Section"
        TB.Name = "Section"
        TB.Cursor = Cursors.Hand
        TB.IsHitTestVisible = True
        If SectionView Then TB.Foreground = Brushes.LightGray Else TB.Foreground = System.Windows.Media.Brushes.DarkGray
        TB.FontFamily = New FontFamily("Arial Bold")
        TB.FontSize = fsize * 1.5
        TB.Measure(New Size(System.Double.PositiveInfinity, System.Double.PositiveInfinity))
        lblsize = TB.DesiredSize
        Canvas.SetLeft(TB, X1 + 0.2 * lblsize.Width)
        Canvas.SetTop(TB, Y1)
        CanvasUGL.Children.Add(TB)
    End Sub

End Class
