' Draws bridges, culverts and weirs onto the plan canvas as rotated rectangles and lines, saves
' chart canvases as image files, and exports a results grid to a file. DrawBrCulvPlan reads the
' per-section arrays for one section index. It converts world lengths to canvas pixels with the
' ratio CanvasPl.Width / (xMaxP - xMinP), or the height ratio for lengths along the y axis, and
' adds shapes to CanvasPl in back-to-front order. SaveChart and ExportGrid both check the
' registration setting first, then ask for a file name and pick the output format from its
' extension. The menu and button handlers only pass a fixed chart or grid name.
Option Explicit On
Option Infer Off

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports System.IO
Imports System.Xml.Serialization
Imports C1.WPF.FlexGrid


Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "State of the app"
#End Region

#Region "MenuBar"


#Region "Chart Menu"
#Region "Save Chart"

    ''' <summary>
    ''' Adds the plan symbol for section X to CanvasPl, and does nothing unless the type is Bridge,
    ''' Culvert or Weir and BrWid(X) is positive. Dx, Dy, X1, X2, Y1 and Y2 are not local, so every
    ''' call overwrites them as scratch values. It relies on xMaxP, xMinP, yMaxP and yMinP already
    ''' describing the plan extent.
    ''' </summary>
    Public Sub DrawBrCulvPlan(ByVal X As Integer)

        Dim RivSta As Single = 0
        Dim Dd As Double = 0

        Select Case SectionType(X)
            Case "Bridge", "Culvert", "Weir"
            Case Else
                Exit Sub
        End Select

        If BrWid(X) > 0 Then

            ' Xmax is used twice: half of it minus CLSta sets the along-channel shift, and the
            ' right abutment line is drawn only when StaAbR is below it.
            Dim Xmax As Single = FindMaxSta(X)

            ' Direction of the section line from the B point to the T point; a zero Dx is nudged
            ' to 0.0001 so the division below cannot divide by zero, which yields an angle of
            ' about plus or minus 90 degrees.
            Dx = XcrdST(X) - XcrdSB(X)
            If Dx = 0.0 Then
                Dx = 0.0001
            End If

            Dy = YcrdSB(X) - YcrdST(X)
            Dd = Math.Atan((Dy) / Dx) * 180.0 / Math.PI

            ' Atan only covers -90 to 90 degrees, so when the line points toward negative x a half
            ' turn is added or removed by the sign of Dy. Example: Dx = -1, Dy = 1 gives Atan(-1)
            ' = -45, then 180 - 45 = 135; Dx = -1, Dy = -1 gives 45 - 180 = -135.
            If Dx <= 0.0 Then
                If Dy >= 0.0 Then
                    Dd = 180.0 + Dd
                Else
                    Dd = -180.0 + Dd
                End If
            End If
            ' Keeps Dd within -180 to 180 degrees.
            If Dd > 180.0 Then Dd = Dd - 360.0
            If Dd < -180.0 Then Dd = Dd + 360.0

            ' Builds the station label in hundreds-plus notation. Example: 1250.4 gives XX = 12
            ' and IB = 50.4, shown as 12+50. 1299.7 gives IB = 99.7, which would format as 100, so
            ' it rolls over to 13+0.
            Dim SCC As Single = RiverSta(X)
            Dim XX As Integer = CInt(Fix(SCC / 100))
            Dim IB As Single = SCC - XX * 100
            If IB >= 99.5! Then
                XX = XX + 1
                IB = 0!
            End If
            Dim labeltext As String = SectionType(X) & " @ Sta " & Format(XX, "0") & "+" _
                & Format(IB, "0")

            ' New section to draw bridge as actual plan
            Dim xRectangle As New Rectangle
            ' AbutRectangle is the wider backing shape and xRectangle the deck or weir body added
            ' later over it; the Weir case leaves AbutRectangle unstyled.
            Dim AbutRectangle As New Rectangle

            Dim angle As Double = Dd * Math.PI / 180.0 * (-1.0)

            Dim ExtraWid As Double
            Select Case SectionType(X)
                Case "Bridge"
                    ExtraWid = 0.0
                    AbutRectangle.Stroke = Brushes.Gray
                    AbutRectangle.Fill = AbutBrush
                    AbutRectangle.Opacity = 1.0
                    AbutRectangle.StrokeThickness = 1.0
                    AbutRectangle.ToolTip = labeltext
                    ' Width is BrWid in pixels on the horizontal scale. Height is the pixel
                    ' distance between the left and right channel edge points, so before rotation
                    ' the rectangle spans the channel. Example: BrWid 40 on an 800-pixel canvas
                    ' showing 400 units gives 80 pixels.
                    AbutRectangle.Width = BrWid(X) * CanvasPl.Width / (xMaxP - xMinP)
                    ' redefine X1, X2, Y1 and Y2 on left edge of channel
                    Y1 = YCanvasPl(ChEdgeLY(X))
                    Y2 = YCanvasPl(ChEdgeRY(X))
                    Dy = Y2 - Y1
                    X1 = XCanvasPl(ChEdgeLX(X))
                    X2 = XCanvasPl(ChEdgeRX(X))
                    Dx = X2 - X1
                    AbutRectangle.Height = System.Math.Sqrt(Dx ^ 2 + Dy ^ 2) + ExtraWid
                    X1 = XCanvasPl(XcrdSCL(X))  ' set center location at center of structure
                    Y1 = YCanvasPl(YcrdSCL(X))
                    ' Offsetting by half the size puts the rectangle's centre on the structure
                    ' centre point.
                    Canvas.SetLeft(AbutRectangle, X1 - AbutRectangle.Width * 0.5)
                    Canvas.SetTop(AbutRectangle, Y1 - AbutRectangle.Height * 0.5)
                    ' New section to draw bridge as actual plan
                    xRectangle.Stroke = PavementColor
                    xRectangle.Fill = PavementColor
                    xRectangle.Opacity = 1.0
                    xRectangle.StrokeThickness = 1.0
                    xRectangle.ToolTip = labeltext
                    ' The deck is 90 percent of the backing width, leaving 5 percent of the
                    ' backing visible on each side before the transforms are applied.
                    xRectangle.Width = BrWid(X) * 0.9 * CanvasPl.Width / (xMaxP - xMinP)
                    ' redefine X1, X2, Y1 and Y2 on left edge of channel
                    Y1 = YCanvasPl(ChEdgeLY(X))
                    Y2 = YCanvasPl(ChEdgeRY(X))
                    Dy = Y2 - Y1
                    X1 = XCanvasPl(ChEdgeLX(X))
                    X2 = XCanvasPl(ChEdgeRX(X))
                    Dx = X2 - X1
                    xRectangle.Height = Math.Sqrt(Dx ^ 2 + Dy ^ 2) + ExtraWid
                    X1 = XCanvasPl(XcrdSCL(X))  ' set center location at center of structure
                    Y1 = YCanvasPl(YcrdSCL(X))
                    Canvas.SetLeft(xRectangle, X1 - xRectangle.Width * 0.5)
                    Canvas.SetTop(xRectangle, Y1 - xRectangle.Height * 0.5)
                    Exit Select
                Case "Weir"
                    xRectangle.Stroke = Brushes.Gray
                    xRectangle.Fill = Brushes.Gray
                    xRectangle.Opacity = 1.0
                    xRectangle.StrokeThickness = 1.0
                    xRectangle.ToolTip = labeltext
                    xRectangle.Width = BrWid(X) * CanvasPl.Width / (xMaxP - xMinP)
                    Y1 = YCanvasPl(ChEdgeLY(X))
                    Y2 = YCanvasPl(ChEdgeRY(X))
                    Dy = Y2 - Y1
                    X1 = XCanvasPl(ChEdgeLX(X))
                    X2 = XCanvasPl(ChEdgeRX(X))
                    Dx = X2 - X1
                    ' ComputeCrestLen must run first because the height is read from CrestLen(X),
                    ' scaled with the vertical ratio rather than taken from the channel-edge
                    ' distance just computed.
                    ComputeCrestLen(X)
                    xRectangle.Height = CrestLen(X) * CanvasPl.Height / (yMaxP - yMinP)
                    X1 = XCanvasPl(XcrdSCL(X))  ' set center location at center of structure
                    Y1 = YCanvasPl(YcrdSCL(X))
                    Canvas.SetLeft(xRectangle, X1 - xRectangle.Width * 0.5)
                    Canvas.SetTop(xRectangle, Y1 - xRectangle.Height * 0.5)
                    Exit Select
                Case "Culvert"
                    ' Darker rectangle behind culvert pipes
                    ExtraWid = 0.0
                    ' Culvert uses the same backing and 90 percent deck geometry as Bridge, but
                    ' the deck is only 0.7 opaque so the pipe lines, added to the canvas before
                    ' it, show through.
                    AbutRectangle.Stroke = Brushes.Gray
                    AbutRectangle.Fill = Brushes.Gray
                    AbutRectangle.Opacity = 1.0
                    AbutRectangle.StrokeThickness = 1.0
                    AbutRectangle.ToolTip = labeltext
                    AbutRectangle.Width = BrWid(X) * CanvasPl.Width / (xMaxP - xMinP)
                    ' redefine X1, X2, Y1 and Y2 on left edge of channel
                    Y1 = YCanvasPl(ChEdgeLY(X))
                    Y2 = YCanvasPl(ChEdgeRY(X))
                    Dy = Y2 - Y1
                    X1 = XCanvasPl(ChEdgeLX(X))
                    X2 = XCanvasPl(ChEdgeRX(X))
                    Dx = X2 - X1
                    AbutRectangle.Height = System.Math.Sqrt(Dx ^ 2 + Dy ^ 2) + ExtraWid
                    X1 = XCanvasPl(XcrdSCL(X))  ' set center location at center of structure
                    Y1 = YCanvasPl(YcrdSCL(X))
                    Canvas.SetLeft(AbutRectangle, X1 - AbutRectangle.Width * 0.5)
                    Canvas.SetTop(AbutRectangle, Y1 - AbutRectangle.Height * 0.5)
                    ' New section to draw culvert as actual plan
                    xRectangle.Stroke = PavementColor
                    xRectangle.Fill = PavementColor
                    xRectangle.Opacity = 0.7
                    xRectangle.StrokeThickness = 1.0
                    xRectangle.ToolTip = labeltext
                    xRectangle.Width = BrWid(X) * 0.9 * CanvasPl.Width / (xMaxP - xMinP)
                    ' redefine X1, X2, Y1 and Y2 on left edge of channel
                    Y1 = YCanvasPl(ChEdgeLY(X))
                    Y2 = YCanvasPl(ChEdgeRY(X))
                    Dy = Y2 - Y1
                    X1 = XCanvasPl(ChEdgeLX(X))
                    X2 = XCanvasPl(ChEdgeRX(X))
                    Dx = X2 - X1
                    xRectangle.Height = System.Math.Sqrt(Dx ^ 2 + Dy ^ 2) + ExtraWid
                    X1 = XCanvasPl(XcrdSCL(X))  ' set center location at center of structure
                    Y1 = YCanvasPl(YcrdSCL(X))
                    Canvas.SetLeft(xRectangle, X1 - xRectangle.Width * 0.5)
                    Canvas.SetTop(xRectangle, Y1 - xRectangle.Height * 0.5)
                    Exit Select
            End Select

            ' AbutGroup serves the deck with a shift followed by a rotation, while xgroup holds
            ' only the rotation and serves the backing rectangle. The TT assignments just below
            ' are replaced when the groups are assigned, so only the groups take effect.
            Dim AbutGroup = New TransformGroup()
            Dim xgroup As New TransformGroup()

            ' BrSta is the offset in world units between half of Xmax and the centreline station,
            ' turned into a pixel shift with the vertical ratio. Example: Xmax 200 and CLSta 90
            ' give 10 units.
            Dim BrSta As Single = Xmax * 0.5 - CLSta(X)
            Dim TT As New TranslateTransform
            TT.X = 0.0
            TT.Y = BrSta * CanvasPl.Height / (yMaxP - yMinP)
            xRectangle.RenderTransform = TT
            AbutRectangle.RenderTransform = TT
            AbutGroup.Children.Add(TT)

            ' Both rotations turn by Dd + 90 degrees about the rectangle's own centre; WPF applies
            ' group children in order, so the deck is shifted before it is turned.
            Dim ST As New RotateTransform()
            ST.CenterX = xRectangle.Width * 0.5
            ST.CenterY = xRectangle.Height * 0.5
            ST.Angle = Dd + 90.0
            AbutGroup.Children.Add(ST)

            Dim RT As New RotateTransform()
            RT.CenterX = AbutRectangle.Width * 0.5
            RT.CenterY = AbutRectangle.Height * 0.5
            RT.Angle = Dd + 90.0
            xgroup.Children.Add(RT)
            AbutRectangle.RenderTransform = xgroup
            xRectangle.RenderTransform = AbutGroup
            ' Added first so every later shape paints over it.
            CanvasPl.Children.Add(AbutRectangle)

            ' cc and ee are the canvas centre of the structure, used as the fixed pivot so the
            ' abutment lines turn together with the deck.
            Dim ll As Single = XCanvasPl(XcrdSCL(X)) - xRectangle.Width * 0.5  ' left edge
            Dim rr As Single = ll + xRectangle.Width  ' right edge
            Dim cc As Double = ll + (rr - ll) * 0.5     ' center (x)
            Dim ee As Double = YCanvasPl(YcrdSCL(X))    ' (y)

            ' Add abutment to LEFT CHANNEL
            Dim L1 As New Line
            Dim LR As New Line
            If SectionType(X) = "Bridge" Then
                ' The left abutment line is drawn only for a positive StaAbL. Its y position is
                ' the structure centre moved by CLSta - StaAbL, giving a dashed line across the
                ' deck width at the abutment station.
                If StaAbL(X) > 0.0 Then
                    L1 = New Line
                    L1.Stroke = Brushes.LightGray
                    L1.StrokeThickness = 2.0
                    L1.StrokeDashArray = LineDashArray
                    ' left abutment
                    L1.X1 = XCanvasPl(XcrdSCL(X)) - xRectangle.Width * 0.5 ' left edge
                    L1.Y1 = YCanvasPl(YcrdSCL(X) + CLSta(X) - StaAbL(X))
                    L1.X2 = L1.X1 + xRectangle.Width
                    L1.Y2 = L1.Y1
                    ' rotate to crossing angle
                    Dim M As New RotateTransform(Dd + 90.0, cc, ee)
                    L1.RenderTransform = M
                End If
                ' Same construction for the right abutment, drawn only when StaAbR lies below
                ' Xmax.
                If StaAbR(X) < Xmax Then
                    LR = New Line
                    LR.Stroke = Brushes.LightGray
                    LR.StrokeThickness = 2.0
                    LR.StrokeDashArray = LineDashArray
                    ' right abutment
                    LR.X1 = XCanvasPl(XcrdSCL(X)) - xRectangle.Width * 0.5 ' left edge
                    LR.Y1 = YCanvasPl(YcrdSCL(X) + CLSta(X) - StaAbR(X))
                    LR.X2 = LR.X1 + xRectangle.Width
                    LR.Y2 = LR.Y1
                    ' rotate to crossing angle
                    Dim M As New RotateTransform(Dd + 90.0, cc, ee)
                    LR.RenderTransform = M
                End If
            ElseIf SectionType(X) = "Culvert" Then

                ' PipeC starts one step low because the loop adds 1 before each use, so the Nb
                ' pipes sit at offsets from -(Nb-1)/2 to +(Nb-1)/2 pipe spans. Example: Nb = 3
                ' starts at -2 and yields -1, 0 and 1; Nb = 1 yields 0; Nb = 0 runs no pass.
                Dim PipeC As Single = Nb(X) - 1
                PipeC = -PipeC * 0.5 - 1.0  ' Center center

                Dim CLY As Single
                For Y = Nb(X) To 1 Step -1
                    Dim L2 As New Line
                    ' Stroke colour comes from shape and material: CuShape 1 uses WhiteSmoke or
                    ' LightSlateGray, other shapes use CulvBrush or CulvMetalBrush. A material
                    ' code outside 0 to 5 leaves Stroke unset, so that pipe is not painted.
                    If CuShape(X) = 1 Then
                        Select Case CulvMat(X)
                            Case 0, 3
                                L2.Stroke = Brushes.WhiteSmoke
                            Case 1, 2, 4, 5
                                L2.Stroke = Brushes.LightSlateGray
                        End Select
                    Else
                        Select Case CulvMat(X)
                            Case 0, 3
                                L2.Stroke = CulvBrush
                            Case 1, 2, 4, 5
                                L2.Stroke = CulvMetalBrush
                        End Select
                    End If
                    L2.Opacity = 1.0
                    PipeC = PipeC + 1.0
                    CLY = PSpan(X) * PipeC  ' first pipe is the center
                    ' Each pipe is a line whose thickness is the pipe span in pixels and which
                    ' runs the full structure width. Its y position adds the pipe offset to the
                    ' shift CLSta - CLStaCulv from the structure centre.
                    L2.StrokeThickness = PSpan(X) * CanvasPl.Width / (xMaxP - xMinP)
                    L2.X1 = XCanvasPl(XcrdSCL(X) - BrWid(X) * 0.5)
                    L2.Y1 = YCanvasPl(YcrdSCL(X) + (CLSta(X) - CLStaCulv(X)) + CLY)
                    ChEdgeRY(X) = ChEdgeRY(X)
                    L2.X2 = L2.X1 + BrWid(X) * CanvasPl.Width / (xMaxP - xMinP)
                    L2.Y2 = L2.Y1
                    ' cc moves to this pipe's midpoint and is the pivot for its rotation; after
                    ' the loop it keeps the last pipe's midpoint, which the face and stripe group
                    ' below then uses.
                    cc = L2.X1 + (L2.X2 - L2.X1) * 0.5     ' center (x)
                    Dim M As New RotateTransform(Dd + 90.0, cc, ee)
                    L2.RenderTransform = M
                    CanvasPl.Children.Add(L2)
                Next
            End If

            ' The deck is added after the backing and pipes so it paints over them. The abutment
            ' lines follow on top, using the same tests that built them.
            CanvasPl.Children.Add(xRectangle)
            If StaAbL(X) > 0.0 Then CanvasPl.Children.Add(L1)
            If StaAbR(X) < Xmax Then CanvasPl.Children.Add(LR)

            If SectionType(X) = "Bridge" Or SectionType(X) = "Culvert" Then

                ' A fresh group repeats the deck's shift but pivots the rotation on cc and ee,
                ' because the face and stripe lines are placed in canvas coordinates rather than
                ' inside a rectangle.
                AbutGroup = New TransformGroup()
                TT = New TranslateTransform
                TT.X = 0.0
                TT.Y = BrSta * CanvasPl.Height / (yMaxP - yMinP)
                AbutGroup.Children.Add(TT)

                Dim RT1 As New RotateTransform()
                RT1.CenterX = cc
                RT1.CenterY = ee
                RT1.Angle = Dd + 90.0
                AbutGroup.Children.Add(RT1)

                ' Add Bridge Face
                Dim ll1 As Double = 0.5 * SIFt * CanvasPl.Width / (xMaxP - xMinP)
                Dim BF As New Line
                BF.Stroke = Brushes.White
                BF.StrokeThickness = ll1
                If BF.StrokeThickness > 6.0 Then BF.StrokeThickness = 6.0
                If BF.StrokeThickness < 1.0 Then BF.StrokeThickness = 1.0
                BF.Fill = Brushes.White
                BF.Opacity = 0.9
                ' The left face sits one SIFt length in from the deck's left edge and runs the
                ' deck's full height.
                BF.X1 = XCanvasPl(XcrdSCL(X)) - xRectangle.Width * 0.5 + 1.0F * (SIFt) * CanvasPl.Width / (xMaxP - xMinP)
                BF.Y1 = YCanvasPl(YcrdSCL(X)) - xRectangle.Height * 0.5
                BF.X2 = BF.X1
                BF.Y2 = BF.Y1 + xRectangle.Height
                BF.RenderTransform = AbutGroup
                CanvasPl.Children.Add(BF)

                BF = New Line
                BF.Stroke = Brushes.White
                BF.StrokeThickness = ll1
                If BF.StrokeThickness > 6.0 Then BF.StrokeThickness = 6.0
                If BF.StrokeThickness < 1.0 Then BF.StrokeThickness = 1.0
                BF.Fill = Brushes.White
                BF.Opacity = 0.9
                ' The right face mirrors the left, one SIFt length in from the right edge.
                BF.X1 = XCanvasPl(XcrdSCL(X)) + xRectangle.Width * 0.5 - 1.0F * (SIFt) * CanvasPl.Width / (xMaxP - xMinP)
                BF.Y1 = YCanvasPl(YcrdSCL(X)) - xRectangle.Height * 0.5
                BF.X2 = BF.X1
                BF.Y2 = BF.Y1 + xRectangle.Height
                BF.RenderTransform = AbutGroup
                CanvasPl.Children.Add(BF)

                ' Center stripe
                Dim YellowBrush As New SolidColorBrush
                YellowBrush.Color = Color.FromRgb(255, 194, 14)
                BF = New Line
                BF.Stroke = YellowBrush
                BF.StrokeThickness = ll1 * 3.0
                If BF.StrokeThickness < 1.0 Then BF.StrokeThickness = 1.0
                BF.Fill = YellowBrush
                BF.Opacity = 0.9
                BF.X1 = XCanvasPl(XcrdSCL(X))
                BF.Y1 = YCanvasPl(YcrdSCL(X)) - xRectangle.Height * 0.5
                BF.X2 = BF.X1
                BF.Y2 = BF.Y1 + xRectangle.Height
                BF.RenderTransform = AbutGroup
                CanvasPl.Children.Add(BF)

                BF = New Line
                BF.Stroke = PavementColor
                BF.StrokeThickness = ll1 * 1.0
                If BF.StrokeThickness < 1.0 Then BF.StrokeThickness = 1.0
                BF.Fill = PavementColor
                BF.Opacity = 0.9
                BF.X1 = XCanvasPl(XcrdSCL(X))
                BF.Y1 = YCanvasPl(YcrdSCL(X)) - xRectangle.Height * 0.5
                BF.X2 = BF.X1
                BF.Y2 = BF.Y1 + xRectangle.Height
                BF.RenderTransform = AbutGroup
                CanvasPl.Children.Add(BF)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves the canvas chosen by Chartname as an image file, after the registration check.
    ''' Rendering uses the canvas's current ActualWidth and ActualHeight at 96 DPI, so the image
    ''' matches the on-screen size. A Chartname that no case matches writes no file but still shows
    ''' the saved message.
    ''' </summary>
    Public Sub SaveChart(ByVal Chartname As String)

        ' When not registered, the Register dialog is shown and the setting is read again; the
        ' save goes ahead only if the dialog left it true.
        If My.Settings.IsReg = False Then
            Dim REG As New Register()
            REG.ShowDialog()
            If My.Settings.IsReg = False Then Exit Sub
        End If

        Dim sfd As New Microsoft.Win32.SaveFileDialog
        sfd.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"

        If sfd.ShowDialog() = True Then
            ' BMP is the default encoder; only a name ending in .jpg or .png, compared in lower
            ' case, switches it.
            Dim pbe1 As BitmapEncoder = New BmpBitmapEncoder
            If LCase(sfd.FileName).EndsWith(".jpg") Then pbe1 = New JpegBitmapEncoder
            If LCase(sfd.FileName).EndsWith(".png") Then pbe1 = New PngBitmapEncoder
            Select Case Chartname
                Case "Model"
                    Dim con As Canvas = Canvas1
                    Dim xrtb As New RenderTargetBitmap(CInt(con.ActualWidth), CInt(con.ActualHeight), 96, 96, PixelFormats.Pbgra32)
                    xrtb.Render(con)
                    Dim fs1 As New FileStream(sfd.FileName, FileMode.Create)
                    pbe1.Frames.Add(BitmapFrame.Create(xrtb))
                    pbe1.Save(fs1)
                    fs1.Close()
                Case "Section"
                    Dim con As Canvas = CanvasCh
                    Dim xrtb As New RenderTargetBitmap(CInt(con.ActualWidth), CInt(con.ActualHeight), 96, 96, PixelFormats.Pbgra32)
                    xrtb.Render(con)
                    Dim fs1 As New FileStream(sfd.FileName, FileMode.Create)
                    pbe1.Frames.Add(BitmapFrame.Create(xrtb))
                    pbe1.Save(fs1)
                    fs1.Close()
                Case "Plan"
                    Dim con As Canvas = CanvasPl
                    Dim xrtb As New RenderTargetBitmap(CInt(con.ActualWidth), CInt(con.ActualHeight), 96, 96, PixelFormats.Pbgra32)
                    xrtb.Render(con)
                    Dim fs1 As New FileStream(sfd.FileName, FileMode.Create)
                    pbe1.Frames.Add(BitmapFrame.Create(xrtb))
                    pbe1.Save(fs1)
                    fs1.Close()
                Case "Profile", "3D View"
                    ' Profile and 3D View share one branch, which picks the canvas by name.
                    Dim con As Canvas = If(Chartname = "Profile", CanvasPr, Canvas3D)
                    Dim xrtb As New RenderTargetBitmap(CInt(con.ActualWidth), CInt(con.ActualHeight), 96, 96, PixelFormats.Pbgra32)
                    xrtb.Render(con)
                    Dim fs1 As New FileStream(sfd.FileName, FileMode.Create)
                    pbe1.Frames.Add(BitmapFrame.Create(xrtb))
                    pbe1.Save(fs1)
                    fs1.Close()
            End Select
            Msg = "Your " & Chartname & " has been saved."
            MessageBox.Show(Msg, "Save " & Chartname,
                        System.Windows.MessageBoxButton.OK)
        End If
    End Sub

    ''' <summary>
    ''' Each menu handler passes one of the fixed names that SaveChart's Select Case matches.
    ''' </summary>
    Private Sub MenuSaveChPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveChPlot.Click
        SaveChart("Section")
    End Sub

    Private Sub MenuSavePlanPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSavePlanPlot.Click
        SaveChart("Plan")
    End Sub

    Private Sub MenuSaveProfPlot_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveProfPlot.Click
        SaveChart("Profile")
    End Sub
#End Region
#End Region

#Region "Export Menu"
#Region "Export Results"
    ''' <summary>
    ''' Writes the C1FlexGrid named Gridname, found in MainGrid by FindName, to a user-chosen file
    ''' after the same registration check as SaveChart. The grid is looked up before the dialog
    ''' opens, and a name that is not found leaves MyGrid as Nothing.
    ''' </summary>
    Public Sub ExportGrid(ByVal Gridname As String)

        If My.Settings.IsReg = False Then
            Dim REG As New Register()
            REG.ShowDialog()
            If My.Settings.IsReg = False Then Exit Sub
        End If

        Dim MyGrid As C1FlexGrid = MainGrid.FindName(Gridname)

        Dim sfd As New Microsoft.Win32.SaveFileDialog
        sfd.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"

        If sfd.ShowDialog() = True Then
            Using stream = sfd.OpenFile()
                ' The extension test on SafeFileName is case-sensitive: only names ending in
                ' lower-case .csv or .txt get CSV or text, and every other name is saved as HTML.
                ' The Using block closes the stream that OpenFile created.
                If sfd.SafeFileName.EndsWith(".csv") Then
                    MyGrid.Save(stream, FileFormat.Csv)
                ElseIf sfd.SafeFileName.EndsWith(".txt") Then
                    MyGrid.Save(stream, FileFormat.Text)
                Else
                    MyGrid.Save(stream, FileFormat.Html)
                End If
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Exports the grid registered under the name ResultsGrid.
    ''' </summary>
    Private Sub ButExportResults_Click(sender As Object, e As RoutedEventArgs) Handles ButExportResults.Click
        ExportGrid("ResultsGrid")
    End Sub
#End Region
#End Region

#End Region

End Class
