' Draws a plan view of an underground chamber storage layout onto CanvasUGL for the current record
' Rno, and marks which storage types are enabled on the pond buttons. DrawUGGenericLayout reads
' the per-record arrays (span, row count, encasement width, length, header flag, voids) to size
' the footprint. Unless IsEditingUGLay is set, it fits the shared bounds xMinC..yMaxC to the
' canvas shape. It then builds each shape as a path string of world points converted by XCanvasUGL
' and YCanvasUGL, and adds dimension labels, title, summary, footer and Plan/Section text blocks.
' It also writes UGEnds(Rno), which later steps read. HighlightPondButs resets four buttons to
' regular weight and then bolds those whose StorageType flag is set.
Imports System.Globalization
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes

Partial Public Class PondDesignWindow
    Inherits Window

#Region "Draw generic layout"

    ''' <summary>
    ''' Rebuilds the whole plan drawing from scratch, in paint order: stone rectangle, headers and
    ''' grid ellipses, chamber rows, then the labels and view toggles on top.
    ''' </summary>
    Private Sub DrawUGGenericLayout()
        Dim mylabel As New Label
        Const LabelSize = 12
        Dim mySize As New Size
        Dim X, Yside, Xmid, Ymid As Single
        Dim ChX As Single = 0
        Dim ChX1 As Single = 0
        Dim ChY As Single = 0
        Dim ChY1 As Single = 0
        Dim CvYr, CvXr As Single
        Dim Dx, Dy As Single
        Dim myPath As Path
        Dim CylHeight, CylRadius As Single
        Dim Xc, Yc, CHXincr As Single
        Dim TotWidth, TotLength As Single
        Dim GridMod As Ellipse

        ' Clearing first makes each call a full redraw; without it shapes from earlier calls would
        ' pile up on the canvas.
        Call CanvasUGL.Children.Clear()

        ' Width-to-height ratio of the canvas, used below to give the world box the same
        ' proportions as the canvas.
        CvYr = CanvasUGL.Width / CanvasUGL.Height

        ' A zero span or zero row count leaves the canvas empty. This also prevents a zero
        ' TotWidth from collapsing the y bounds to nothing.
        If UGSpan(Rno) = 0 Or Nb(Rno) = 0 Then Exit Sub

        CHXincr = 0 : TotWidth = 0 : TotLength = 0

        ' With encasement each row takes UGEncWidth and the stone margin beside a chamber is half
        ' the difference. Example: span 3, encasement width 4, 5 rows gives TotWidth 20 and UGEnds
        ' 0.5. Without encasement rows touch and there is no margin.
        If UGEncasement(Rno) Then
            TotWidth = UGEncWidth(Rno) * Nb(Rno)
            UGEnds(Rno) = (UGEncWidth(Rno) - UGSpan(Rno)) * 0.5
        Else
            TotWidth = UGSpan(Rno) * Nb(Rno)
            UGEnds(Rno) = 0
        End If

        ' Length gains one margin at each end, plus one span at each end when headers are present.
        ' Example: UGLength 50 and UGEnds 0.5 give 51, or 57 with headers.
        TotLength = UGLength(Rno) + UGEnds(Rno) * 2

        If Header(Rno) Then
            TotLength += 2 * UGSpan(Rno)
        End If

        ' preliminary section view to establish limits

        If Not IsEditingUGLay Then

            ' Pads the footprint by 10% before and after its length, 20% below and 25% above its
            ' width, leaving room for labels. While editing, the previous bounds are kept
            ' unchanged.
            xMaxC = 0 + 1.1 * TotLength
            xMinC = 0 - 0.1 * TotLength
            yMinC = 0 - 0.2 * TotWidth
            yMaxC = 0 + 1.25 * TotWidth

            ' Widens whichever range is too short, symmetrically, so the box matches CvYr.
            ' Example: TotLength 57 and TotWidth 20 give an x range of 68.4 and a y range of 29.
            ' On an 800x400 canvas CvYr is 2, and 68.4/2 = 34.2 >= 29, so y grows by 5.2 (2.6 each
            ' side) to -6.6..27.6.
            If (xMaxC - xMinC) / CvYr >= (yMaxC - yMinC) Then
                Dx = yMaxC - yMinC
                Dy = (xMaxC - xMinC) / CvYr
                yMaxC = yMaxC + (Dy - Dx) * 0.5
                yMinC = yMinC - (Dy - Dx) * 0.5
            Else
                ' Here the y range dominates, so the x range is stretched to y range times CvYr.
                ' Dx holds the current extent and Dy the target.
                Dx = xMaxC - xMinC
                Dy = (yMaxC - yMinC) * CvYr
                xMaxC = xMaxC + (Dy - Dx) * 0.5
                xMinC = xMinC - (Dy - Dx) * 0.5
            End If

        End If
        ' Draw stone encasement  

        myPath = New Path
        myPath.ToolTip = "Stone Encasement"
        sData = ""
        myPath.Fill = Brushes.DarkGray

        ' UGVoids is treated as a percentage. Example: 40 gives opacity 0.6, so more voids draw
        ' lighter stone.
        myPath.Opacity = 1 - UGVoids(Rno) * 0.01

        ' Traces the closed rectangle (0,0) to (0,W) to (L,W) to (L,0) and back, where W is
        ' TotWidth and L is TotLength.
        X1 = XCanvasUGL(0)
        Y1 = YCanvasUGL(0)
        X2 = X1
        Y2 = YCanvasUGL(TotWidth)

        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        ' Records the midpoint of the left edge for the rotated width label drawn later.
        X = X1 : Yside = Y2 + (Y1 - Y2) * 0.5

        X2 = XCanvasUGL(TotLength)
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

        ' Records the midpoint of the edge at TotWidth for the length label drawn later.
        Xmid = X1 + (X2 - X1) * 0.5 : Ymid = Y2

        Y2 = Y1
        sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

        ' The coordinates were written with InvariantCulture so Geometry.Parse always sees period
        ' decimals. Comma-decimal cultures would otherwise produce strings the parser misreads.
        myPath.Data = Geometry.Parse(sData)

        CanvasUGL.Children.Add(myPath)

        ' A second path with the same geometry draws the border at full opacity over the
        ' translucent fill.
        myPath = New Path
        myPath.Stroke = Brushes.Gray
        myPath.StrokeThickness = 2
        myPath.Data = Geometry.Parse(sData)
        CanvasUGL.Children.Add(myPath)

        ' Draw underground chamber
        Call GetChamberBrush(-1)

        ' Horizontal gradient (StartPoint 0,0 to EndPoint 1,0) using four stops held in shared
        ' fields, dark-light-light-dark. Freezing makes it read-only so both headers can share it.
        Dim ChLinGrBrush = New LinearGradientBrush()
        ChLinGrBrush.StartPoint = New Point(0, 0)
        ChLinGrBrush.EndPoint = New Point(1, 0)
        ChLinGrBrush.GradientStops.Add(ChDarkColor1)
        ChLinGrBrush.GradientStops.Add(ChLightColor1)
        ChLinGrBrush.GradientStops.Add(ChLightColor2)
        ChLinGrBrush.GradientStops.Add(ChDarkColor2)
        ChLinGrBrush.Freeze()
        ChamberColor.Color = Colors.DarkSlateGray

        Dim ChHeaderSpan As Single = 0

        ' ChX1 is the centre-to-centre row pitch. It is also printed as the "o.c." spacing in the
        ' summary label.
        If UGEncasement(Rno) Then
            ChX1 = UGEncWidth(Rno)
        Else
            ChX1 = UGSpan(Rno)
        End If

        ' Each header is one span long and covers the band from the outer edge of the first row to
        ' the outer edge of the last. Example: W 20, pitch 4, span 3 gives 0.5..19.5, lining up
        ' with the 0.5 stone margin on each side.
        If Header(Rno) Then
            ChHeaderSpan = UGSpan(Rno)
            myPath = New Path
            myPath.ToolTip = "Inflow Header"
            sData = ""
            If UGShape(Rno) = "Box" Then
                myPath.Fill = Brushes.SlateGray
                myPath.Stroke = Brushes.DarkSlateGray
                myPath.StrokeThickness = 2
            Else
                myPath.Fill = ChLinGrBrush
            End If
            Y1 = YCanvasUGL(TotWidth - ChX1 * 0.5 + 0.5 * UGSpan(Rno))
            X1 = XCanvasUGL(UGEnds(Rno))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            X2 = XCanvasUGL(UGEnds(Rno) + ChHeaderSpan)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Y2 = YCanvasUGL(0 + ChX1 * 0.5 - 0.5 * UGSpan(Rno))
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            X2 = X1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            myPath.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(myPath)

            myPath = New Path
            myPath.ToolTip = "Outflow Header"
            sData = ""
            If UGShape(Rno) = "Box" Then
                myPath.Fill = Brushes.SlateGray
                myPath.Stroke = Brushes.DarkSlateGray
                myPath.StrokeThickness = 2
            Else
                myPath.Fill = ChLinGrBrush
                myPath.StrokeThickness = 0
            End If
            Y1 = YCanvasUGL(TotWidth - ChX1 * 0.5 + 0.5 * UGSpan(Rno))
            ' The outflow header starts where the chambers end, at UGEnds + header span +
            ' UGLength, and is one span long.
            X1 = XCanvasUGL(UGEnds(Rno) + ChHeaderSpan + UGLength(Rno))
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
            Y2 = Y1
            X2 = XCanvasUGL(UGEnds(Rno) + ChHeaderSpan + UGLength(Rno) + ChHeaderSpan)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            Y2 = YCanvasUGL(0 + ChX1 * 0.5 - 0.5 * UGSpan(Rno))
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            X2 = X1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            myPath.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(myPath)

            ' Grid modules if not chambers

            If UGShape(Rno) <> "Box" Then

                ' Each grid module is an ellipse 0.75 span wide and one span tall. Subtracting
                ' Xc/2 below centres it on the header/chamber joint.
                Xc = UGSpan(Rno) * 0.75
                Yc = UGSpan(Rno)

                GridMod = New Ellipse
                ' One ellipse per row at the inflow joint; the loop after this one repeats it at
                ' the outflow joint, shifted by UGLength.
                For Y = 0 To Nb(Rno) - 1

                    GridMod = New Ellipse
                    GridMod.StrokeThickness = 0
                    GridMod.Fill = ChamberBrush

                    Y1 = YCanvasUGL(TotWidth - ChX1 * 0.5 - Y * ChX1 + 0.5 * UGSpan(Rno))
                    X1 = XCanvasUGL(UGEnds(Rno) + ChHeaderSpan - Xc * 0.5)

                    ' Converts world size to pixels with the same canvas-to-bounds scale. Example:
                    ' Xc 2.25, canvas width 800 and x range 68.4 give about 26.3 px.
                    GridMod.Width = (Xc * CanvasUGL.Width) / (xMaxC - xMinC)
                    GridMod.Height = (Yc * CanvasUGL.Height) / (yMaxC - yMinC)
                    Canvas.SetLeft(GridMod, X1)
                    Canvas.SetTop(GridMod, Y1)
                    CanvasUGL.Children.Add(GridMod)

                Next

                GridMod = New Ellipse
                For Y = 0 To Nb(Rno) - 1

                    GridMod = New Ellipse
                    GridMod.Fill = ChamberBrush
                    GridMod.StrokeThickness = 0

                    Y1 = YCanvasUGL(TotWidth - ChX1 * 0.5 - Y * ChX1 + 0.5 * UGSpan(Rno))
                    X1 = XCanvasUGL(UGEnds(Rno) + ChHeaderSpan - Xc * 0.5 + UGLength(Rno))

                    GridMod.Width = (Xc * CanvasUGL.Width) / (xMaxC - xMinC)
                    GridMod.Height = (Yc * CanvasUGL.Height) / (yMaxC - yMinC)
                    Canvas.SetLeft(GridMod, X1)
                    Canvas.SetTop(GridMod, Y1)
                    CanvasUGL.Children.Add(GridMod)

                Next
            End If
        End If

        ' One closed rectangle per row. Row Y is centred at TotWidth - ChX1/2 - Y*ChX1 and extends
        ' half a span each way. Example: W 20, pitch 4, span 3 puts row 0 at 16.5..19.5 and row 4
        ' at 0.5..3.5.
        For Y = 0 To Nb(Rno) - 1

            myPath = New Path
            myPath.ToolTip = "Chamber"

            sData = ""
            If UGShape(Rno) = "Box" Then
                myPath.Fill = Brushes.SlateGray
                myPath.Stroke = Brushes.DarkSlateGray
                myPath.StrokeThickness = 2
            Else
                myPath.Fill = ChamberBrush
                myPath.StrokeThickness = 0
            End If
            Y1 = YCanvasUGL(TotWidth - ChX1 * 0.5 - Y * ChX1 + 0.5 * UGSpan(Rno))
            ' Rows start after the end margin and the inflow header; without headers ChHeaderSpan
            ' is 0 and rows start at the margin.
            X1 = XCanvasUGL(UGEnds(Rno) + ChHeaderSpan)
            sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            Y2 = Y1
            X2 = XCanvasUGL(UGEnds(Rno) + UGLength(Rno) + ChHeaderSpan)
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            Y2 = YCanvasUGL(TotWidth - ChX1 * 0.5 - Y * ChX1 - 0.5 * UGSpan(Rno))
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            X2 = X1
            sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

            sData = sData & " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

            myPath.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(myPath)
        Next

        mylabel = New Label
        mylabel.Content = Format(TotWidth, UnitFormat) & " " & UnitFeet
        mylabel.Foreground = Brushes.Black
        mylabel.FontFamily = New FontFamily("Arial")
        mylabel.FontSize = LabelSize
        ' Measuring against infinite space fills DesiredSize before the label has been laid out.
        ' The size is needed here to offset the label from its anchor.
        mylabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = mylabel.DesiredSize
        Canvas.SetLeft(mylabel, X - 0.5 * mySize.Width)
        Canvas.SetTop(mylabel, Yside + 1.0 * mySize.Height)
        mylabel.RenderTransformOrigin = New Point(0, 0)
        ' Rotates about the label's top-left so the width text runs up the left edge.
        mylabel.RenderTransform = New RotateTransform(-90)
        CanvasUGL.Children.Add(mylabel)

        mylabel = New Label
        mylabel.Content = Format(TotLength, UnitFormat) & " " & UnitFeet
        mylabel.Foreground = Brushes.Black
        mylabel.FontFamily = New FontFamily("Arial")
        mylabel.FontSize = LabelSize
        mylabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = mylabel.DesiredSize
        Canvas.SetLeft(mylabel, Xmid - 0.5 * mySize.Width)
        ' Subtracting the label height sets its bottom on the edge at TotWidth.
        Canvas.SetTop(mylabel, Ymid - 1.0 * mySize.Height)
        CanvasUGL.Children.Add(mylabel)

        ' Draw Pond Size Label

        mylabel = New Label
        mylabel.Content = Rv(Rno) & " Underground Storage"
        mylabel.Foreground = Brushes.Gray
        mylabel.FontFamily = New FontFamily("Arial Bold")
        mylabel.FontSize = 24
        mylabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = mylabel.DesiredSize
        X1 = CanvasUGL.Width * 0.5 - mySize.Width * 0.5
        Y1 = 0.025 * CanvasUGL.Height
        Canvas.SetLeft(mylabel, X1)
        Canvas.SetTop(mylabel, Y1)
        CanvasUGL.Children.Add(mylabel)

        mylabel = New Label

        ' "0.#" shows the pitch with at most one decimal place.
        mylabel.Content = UGShape(Rno) & " Chambers, " & Nb(Rno).ToString & " Rows @ " &
             Format(ChX1, "0.#") & "-" & UnitFeet & " o.c."

        mylabel.Content = mylabel.Content & ", " &
        Format(UGRise(Rno), UnitFormat) & " " & UnitFeet & " x " &
        Format(UGSpan(Rno), UnitFormat) & " " & UnitFeet & " x " &
        Format(UGLength(Rno), UnitFormat) & " " & UnitFeet & " (h x w x l)"

        ' FormatVol chooses the number format from the storage value itself.
        mylabel.Content = mylabel.Content & ". Total Storage = " & Format(TotChStorage(Rno), FormatVol(TotChStorage(Rno))) & " " & UnitVol

        mylabel.Foreground = Brushes.Gray
        mylabel.FontFamily = New FontFamily("Arial")
        mylabel.FontSize = 18
        mylabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ' The title's size is still in mySize here, so the summary sits 1.15 title heights below
        ' the title. Swapping this with the next line would offset by the summary's own height.
        Y1 = Y1 + mySize.Height * 1.15
        mySize = mylabel.DesiredSize
        X1 = CanvasUGL.Width * 0.5 - mySize.Width * 0.5
        Canvas.SetLeft(mylabel, X1)
        Canvas.SetTop(mylabel, Y1)
        CanvasUGL.Children.Add(mylabel)

        ' Draw Footer Label

        mylabel = New Label
        ' The footer names headers only when headers were drawn and counted.
        If Header(Rno) Then
            mylabel.Content = "*Total Storage includes stone encasement, chambers & headers. " &
                "Plan layout for hydraulic design only. Not for construction."
        Else
            mylabel.Content = "*Total Storage includes stone encasement & chambers. " &
                "Plan layout for hydraulic design only. Not for construction."
        End If

        mylabel.Foreground = Brushes.Gray
        mylabel.FontFamily = New FontFamily("Arial Italic")
        mylabel.FontSize = 11
        mylabel.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = mylabel.DesiredSize
        ' Anchors the footer's bottom at 99% of canvas height, 0.5% in from the left.
        Y1 = 0.99 * CanvasUGL.Height - mySize.Height
        X1 = CanvasUGL.Width * 0.005
        Canvas.SetLeft(mylabel, X1)
        Canvas.SetTop(mylabel, Y1)
        CanvasUGL.Children.Add(mylabel)

        ' Draw Plan/Section Button
        Dim mytextblock As New TextBlock
        ' Named, hit-testable text blocks act as a view toggle. The two foregrounds are always
        ' opposite: Plan is Gray when SectionView is true and LightGray otherwise.
        mytextblock.Text = "Plan"
        mytextblock.Name = "Plan"
        mytextblock.Cursor = Cursors.Hand
        mytextblock.IsHitTestVisible = True

        If SectionView Then
            mytextblock.Foreground = Brushes.Gray
        Else
            mytextblock.Foreground = Brushes.LightGray
        End If

        mytextblock.FontFamily = New FontFamily("Arial Bold")
        mytextblock.FontSize = 18
        mytextblock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = mytextblock.DesiredSize
        X1 = CanvasUGL.Width * 0.5
        Y1 = CanvasUGL.Height * 0.9
        ' Plan ends 0.2 of its width left of centre and Section starts 0.2 of its width right of
        ' centre, leaving a gap between them.
        Canvas.SetLeft(mytextblock, X1 - 1.2 * mySize.Width)
        Canvas.SetTop(mytextblock, Y1)
        CanvasUGL.Children.Add(mytextblock)

        mytextblock = New TextBlock
        mytextblock.Text = "Section"
        mytextblock.Name = "Section"
        mytextblock.Cursor = Cursors.Hand
        mytextblock.IsHitTestVisible = True
        If SectionView Then
            mytextblock.Foreground = Brushes.LightGray
        Else
            mytextblock.Foreground = Brushes.Gray
        End If
        mytextblock.FontFamily = New FontFamily("Arial Bold")
        mytextblock.FontSize = 18
        mytextblock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        mySize = mytextblock.DesiredSize
        Canvas.SetLeft(mytextblock, X1 + 0.2 * mySize.Width)
        Canvas.SetTop(mytextblock, Y1)
        CanvasUGL.Children.Add(mytextblock)

    End Sub
#End Region

#Region "Canvas UG Events"


    ''' <summary>
    ''' Class-level Double pair. DrawUGGenericLayout declares its own Single Dx and Dy, which shadow
    ''' these inside that method, so its assignments leave these fields unchanged.
    ''' </summary>
    Dim Dx, Dy As Double

#End Region

#Region "Highlight Buttons"

    ''' <summary>
    ''' Bold marks each storage type enabled for Rno. Several buttons can be bold at once.
    ''' </summary>
    Private Sub HighlightPondButs()

        PondContoursBut.FontFamily = New FontFamily("Segoe UI")
        PondTrapezoidBut.FontFamily = New FontFamily("Segoe UI")
        PondChambersBut.FontFamily = New FontFamily("Segoe UI")
        PondManualBut.FontFamily = New FontFamily("Segoe UI")

        ' Index 0 maps to contours, 1 to trapezoid, 2 to chambers and 3 to manual. Flags outside
        ' 0..3 are not read.
        For I As Integer = 0 To 3
            If StorageType(I, Rno) Then
                Select Case I
                    Case 0
                        PondContoursBut.FontFamily = New FontFamily("Segoe UI Bold")
                    Case 1
                        PondTrapezoidBut.FontFamily = New FontFamily("Segoe UI Bold")
                    Case 2
                        PondChambersBut.FontFamily = New FontFamily("Segoe UI Bold")
                    Case 3
                        PondManualBut.FontFamily = New FontFamily("Segoe UI Bold")
                End Select

            End If
        Next
    End Sub

#End Region

#Region "Canvases Child Controls"

#End Region

End Class
