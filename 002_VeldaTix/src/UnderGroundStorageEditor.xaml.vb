Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits Window

#Region "Global Declarations"

#End Region

#Region "Manufactured UG Layout"

    'Generic cross-section used for editing layouts
    Private Sub DrawUGGenericLayout()
        Dim lblTmp As New Label
        Dim sz As New Size
        Dim FontHeight As Double = 12
        Dim X1Dim, Y1Dim, X2Dim, Y2Dim As Single    'X and Y at beginning, end, and top or bottom (middle) of first line
        Dim xPlanLength, yPlanLength, xPlanWidth, yPlanWidth, dxe As Single     'dxe = chamber encasement width
        Dim CanvasRatio As Single

        'For U/G layout editor
        Dim UGrect As Shapes.Path
        Dim LinGrBrush As LinearGradientBrush

        CanvasUGL.Children.Clear()

        CanvasRatio = CanvasUGL.Width / CanvasUGL.Height
        ' The canvas is already cleared, so a zero span or a zero row count leaves it empty and
        ' nothing below is drawn.
        If UGSpan(Rno) = 0 Or Nb(Rno) = 0 Then
            Exit Sub
        End If

        xPlanLength = 0

        yPlanLength = 0
        'is chamber encased with stone?
        If UGEncasement(Rno) Then
            yPlanWidth = UGEncWidth(Rno) * Nb(Rno)
            ' UGEnds is the stone on each side of a chamber. It is written back to the shared
            ' array and reused as the end stone along the length. Example: an encasement width of
            ' 6 and a span of 4 give ends of 1.
            UGEnds(Rno) = (UGEncWidth(Rno) - UGSpan(Rno)) * 0.5
        Else
            yPlanWidth = UGSpan(Rno) * Nb(Rno)
            UGEnds(Rno) = 0
        End If

        xPlanWidth = 0
        ' Example: a length of 20 with ends of 1 gives 22. Headers with a span of 4 at both ends
        ' make it 30.
        xPlanLength = UGLength(Rno) + UGEnds(Rno) * 2
        If Header(Rno) Then xPlanLength += 2 * UGSpan(Rno)

        'chambers are (0 to Nb-1) from outside in. Row Nb is beyond the last chamber (inset)
        'Draw 1st chamber as see thru parallelogram on which to draw remaining chambers
        '      _________
        '     /|       /|
        '    / |      / |
        '   (1)|     / (2)
        '      |    /   |
        '      |   /    |
        '      |  /     |
        '      | /      |
        '      |/_______|
        '
        '      |----L----
        '   |?-----W-----?| total width of parallelogram

        'when not editing layout, set plotting limits
        Dim xLW, yLW, xCan, yCan As Single

        ' While editing, the existing limits are kept, so the view does not jump on redraw.
        If Not IsEditingUGLay Then
            xMaxC = 0 + 1.1 * xPlanLength
            xMinC = 0 - 0.1 * xPlanLength
            yMinC = 0 - 0.2 * yPlanWidth
            yMaxC = 0 + 1.25 * yPlanWidth
            ' if Canvas is wider than required, expand world XY to size Canvas
            If (xMaxC - xMinC) / CanvasRatio >= (yMaxC - yMinC) Then
                'canvas world is taller than borders, expand canvas y borders to match canvas
                xLW = (yMaxC - yMinC)
                ' Matching the world window to the canvas aspect keeps one world unit the same
                ' number of pixels in x and y, so chamber ellipses and boxes are not stretched. In
                ' this branch the x range governs, and the y range grows equally above and below.
                yLW = (xMaxC - xMinC) / CanvasRatio
                yMaxC += (yLW - xLW) * 0.5
                yMinC -= (yLW - xLW) * 0.5
            Else
                'canvas world is wider than borders, expand canvas x borders to match canvas
                yLW = (xMaxC - xMinC)
                ' Example: a canvas of 800 x 400 (ratio 2), a length of 22 and a width of 18 give
                ' an x range of 26.4 and a y range of 26.1. Since 26.4 / 2 is under 26.1, x grows
                ' to 26.1 x 2 = 52.2, adding 12.9 on each side.
                xLW = (yMaxC - yMinC) * CanvasRatio
                xMaxC += (xLW - yLW) * 0.5
                xMinC -= (xLW - yLW) * 0.5
            End If
        End If

        UGrect = New Shapes.Path
        UGrect.ToolTip = "Stone Encasement"
        sData = ""

        UGrect.Fill = Brushes.DarkGray
        ' Opacity falls as the void percentage rises: 40 percent voids gives 0.6.
        UGrect.Opacity = 1 - UGVoids(Rno) * 0.01

        'start at top, LHS corner, draw left edge down
        X1 = CSng(XCanvasUGL(0))
        Y1 = CSng(YCanvasUGL(0))            'top left hand corner
        X2 = X1
        Y2 = CSng(YCanvasUGL(yPlanWidth))
        sData = " M " & X1 & "," & Y1
        sData = sData & " L " & X2 & "," & Y2
        X1Dim = X1
        ' This is the midpoint of the left edge, used later to place the width dimension.
        Y1Dim = CSng(Y2 + (Y1 - Y2) * 0.5)

        X2 = CSng(XCanvasUGL(xPlanLength))
        sData = sData & " L " & X2 & "," & Y2
        ' This is the midpoint of the bottom edge, used later to place the length dimension.
        X2Dim = CSng(X1 + (X2 - X1) * 0.5)
        Y2Dim = Y2

        Y2 = Y1 'rot>0 is up, so Y2 is less than Y1 in Cartesian world, but Y2 is down in computer world (canvas)
        sData = sData & " L " & X2 & "," & Y2               'draw right side
        sData = sData & " L " & X1 & "," & Y1               'across the top
        UGrect.Data = Geometry.Parse(sData)
        CanvasUGL.Children.Add(UGrect)

        ' The outline is a second path on the same geometry because the fill path's reduced
        ' opacity would also fade its stroke.
        UGrect = New Shapes.Path
        UGrect.Stroke = Brushes.Gray
        UGrect.StrokeThickness = 2
        UGrect.Data = Geometry.Parse(sData)
        CanvasUGL.Children.Add(UGrect)

        'Draw array of chambers
        GetChamberBrush(-1)

        'chamber 3D brush
        LinGrBrush = New LinearGradientBrush
        LinGrBrush.StartPoint = New Point(0, 0)
        LinGrBrush.EndPoint = New Point(1, 0)
        LinGrBrush.GradientStops.Add(ChDarkColor1)
        LinGrBrush.GradientStops.Add(ChLightColor1)
        LinGrBrush.GradientStops.Add(ChLightColor2)
        LinGrBrush.GradientStops.Add(ChDarkColor2)
        ' This frozen brush is shared by both header paths.
        LinGrBrush.Freeze()

        ChamberColor.Color = Colors.DarkSlateGray

        ' With no header, the offsets below reduce to UGEnds, so chambers start right after the
        ' end stone.
        Dim HeaderWidth As Single = 0   '0 if no header. pipe in dwg, else width of header = span

        'Display the chamber array. First row of chambers is #1 at zero rotation
        'Note chamber edge is not to scale with respect to stone encasement.
        'chamber width adds to block of chambers if not encased with stone
        If UGEncasement(Rno) Then
            ' dxe is the row pitch. Encased rows sit one encasement width apart, and bare chambers
            ' sit one span apart.
            dxe = UGEncWidth(Rno)
        Else
            dxe = UGSpan(Rno)
        End If

        'draw chambers as ellipse, rotated as necessary
        If Header(Rno) Then
            HeaderWidth = UGSpan(Rno)

            'draw inflow header
            'X1=start of chamber row. X2 points to the end of the first chamber (dxe)
            UGrect = New Shapes.Path
            UGrect.ToolTip = "Inflow Header"
            sData = ""
            If UGShape(Rno) = "Box" Then
                UGrect.Fill = Brushes.SlateGray
                UGrect.Stroke = Brushes.DarkSlateGray
                UGrect.StrokeThickness = 2
            Else
                UGrect.Fill = LinGrBrush
            End If
            ' The header runs from the top edge of row 0 to the bottom edge of row Nb-1. With the
            ' example numbers that is from 17 down to 1.
            Y1 = CSng(YCanvasUGL(yPlanWidth - dxe * 0.5 + 0.5 * UGSpan(Rno)))
            X1 = CSng(XCanvasUGL(UGEnds(Rno)))
            sData = " M " & X1 & "," & Y1
            Y2 = Y1
            X2 = CSng(XCanvasUGL(UGEnds(Rno) + HeaderWidth))
            sData = sData & " L " & X2 & "," & Y2               'draw top
            Y2 = CSng(YCanvasUGL(0 + dxe * 0.5 - 0.5 * UGSpan(Rno)))
            sData = sData & " L " & X2 & "," & Y2               'right side
            X2 = X1
            sData = sData & " L " & X2 & "," & Y2               'bottom
            sData = sData & " L " & X1 & "," & Y1               'left side back to top
            UGrect.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(UGrect)

            'draw outflow header
            'X1=start of chamber row. X2 points to the end of the header
            UGrect = New Shapes.Path
            UGrect.ToolTip = "Outflow Header"
            sData = ""
            If UGShape(Rno) = "Box" Then
                UGrect.Fill = Brushes.SlateGray
                UGrect.Stroke = Brushes.DarkSlateGray
                UGrect.StrokeThickness = 2
            Else
                UGrect.Fill = LinGrBrush
                UGrect.StrokeThickness = 0
            End If
            Y1 = CSng(YCanvasUGL(yPlanWidth - dxe * 0.5 + 0.5 * UGSpan(Rno)))
            X1 = CSng(XCanvasUGL(UGEnds(Rno) + HeaderWidth + UGLength(Rno)))
            sData = " M " & X1 & "," & Y1
            Y2 = Y1
            X2 = CSng(XCanvasUGL(UGEnds(Rno) + HeaderWidth + UGLength(Rno) + HeaderWidth))
            sData = sData & " L " & X2 & "," & Y2               'draw top
            Y2 = CSng(YCanvasUGL(0 + dxe * 0.5 - 0.5 * UGSpan(Rno)))
            sData = sData & " L " & X2 & "," & Y2               'right side
            X2 = X1
            sData = sData & " L " & X2 & "," & Y2               'bottom
            sData = sData & " L " & X1 & "," & Y1               'left side back to top
            UGrect.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(UGrect)

            ' Ellipse ends are drawn only for shapes other than "Box"; box chambers keep square
            ' ends.
            If UGShape(Rno) <> "Box" Then
                Dim Xdia As Single = UGSpan(Rno) * 0.75
                Dim Ydia As Single = UGSpan(Rno)
                Dim Chamber As New Shapes.Ellipse

                For Y = 0 To Nb(Rno) - 1
                    Chamber = New Shapes.Ellipse
                    Chamber.StrokeThickness = 0
                    Chamber.Fill = ChamberBrush
                    ' Row Y is centred at yPlanWidth - dxe/2 - Y*dxe, and this is its top edge.
                    ' Example: 3 rows at a pitch of 6 (width 18) with a span of 4 give centres of
                    ' 15, 9 and 3 and tops of 17, 11 and 5.
                    Y1 = CSng(YCanvasUGL(yPlanWidth - dxe * 0.5 - Y * dxe + 0.5 * UGSpan(Rno)))
                    ' The ellipse is shifted left by half its width so it is centred on the joint
                    ' between the header and the chamber row.
                    X1 = CSng(XCanvasUGL(UGEnds(Rno) + HeaderWidth - Xdia * 0.5))
                    ' Width and height are converted with separate x and y scales. These agree
                    ' only because the plotting limits were matched to the canvas aspect.
                    Chamber.Width = Xdia * CanvasUGL.Width / (xMaxC - xMinC)
                    Chamber.Height = Ydia * CanvasUGL.Height / (yMaxC - yMinC)
                    Canvas.SetLeft(Chamber, X1)
                    Canvas.SetTop(Chamber, Y1)
                    CanvasUGL.Children.Add(Chamber)
                Next

                'draw outflow chambers
                For Y = 0 To Nb(Rno) - 1
                    Chamber = New Shapes.Ellipse
                    Chamber.Fill = ChamberBrush
                    Chamber.StrokeThickness = 0
                    Y1 = CSng(YCanvasUGL(yPlanWidth - dxe * 0.5 - Y * dxe + 0.5 * UGSpan(Rno)))
                    X1 = CSng(XCanvasUGL(UGEnds(Rno) + HeaderWidth - Xdia * 0.5 + UGLength(Rno)))
                    Chamber.Width = Xdia * CanvasUGL.Width / (xMaxC - xMinC)
                    Chamber.Height = Ydia * CanvasUGL.Height / (yMaxC - yMinC)
                    Canvas.SetLeft(Chamber, X1)
                    Canvas.SetTop(Chamber, Y1)
                    CanvasUGL.Children.Add(Chamber)
                Next
            End If

        End If

        'draw chamber boxes, one per row
        For Y = 0 To Nb(Rno) - 1        'each y is a chamber row
            UGrect = New Shapes.Path
            UGrect.ToolTip = "Chamber"
            sData = ""
            If UGShape(Rno) = "Box" Then
                UGrect.Fill = Brushes.SlateGray
                UGrect.Stroke = Brushes.DarkSlateGray
                UGrect.StrokeThickness = 2
            Else
                UGrect.Fill = ChamberBrush
                UGrect.StrokeThickness = 0
            End If
            Y1 = CSng(YCanvasUGL(yPlanWidth - dxe * 0.5 - Y * dxe + 0.5 * UGSpan(Rno)))
            X1 = CSng(XCanvasUGL(UGEnds(Rno) + HeaderWidth))
            sData = " M " & X1 & "," & Y1
            Y2 = Y1
            ' Chamber boxes run from the end of the inflow header to the start of the outflow
            ' header.
            X2 = CSng(XCanvasUGL(UGEnds(Rno) + UGLength(Rno) + HeaderWidth))
            sData = sData & " L " & X2 & "," & Y2               'draw top
            Y2 = CSng(YCanvasUGL(yPlanWidth - dxe * 0.5 - Y * dxe - 0.5 * UGSpan(Rno)))
            sData = sData & " L " & X2 & "," & Y2               'right side
            X2 = X1
            sData = sData & " L " & X2 & "," & Y2               'bottom
            sData = sData & " L " & X1 & "," & Y1               'left side back to top
            UGrect.Data = Geometry.Parse(sData)
            CanvasUGL.Children.Add(UGrect)
        Next

        'dimension outside of array = inverts + encasement
        Dim lblHead As New Label
        lblHead.Content = Format(yPlanWidth, UnitFormat) & " " & UnitFeet
        lblHead.Foreground = System.Windows.Media.Brushes.Black
        lblHead.FontFamily = New Windows.Media.FontFamily("Arial")
        lblHead.FontSize = FontHeight
        lblHead.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lblHead.DesiredSize
        Canvas.SetLeft(lblHead, X1Dim - 0.5 * sz.Width)
        Canvas.SetTop(lblHead, Y1Dim + 1 * sz.Height)
        lblHead.RenderTransformOrigin = New Point(0, 0)
        ' Rotation is about the label's top-left corner, so the text reads upward along the left
        ' edge from the point set above.
        lblHead.RenderTransform = New RotateTransform(-90)
        CanvasUGL.Children.Add(lblHead)

        lblHead = New Label
        lblHead.Content = Format(xPlanLength, UnitFormat) & " " & UnitFeet
        lblHead.Foreground = System.Windows.Media.Brushes.Black
        lblHead.FontFamily = New Windows.Media.FontFamily("Arial")
        lblHead.FontSize = FontHeight
        lblHead.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lblHead.DesiredSize
        Canvas.SetLeft(lblHead, X2Dim - 0.5 * sz.Width)
        Canvas.SetTop(lblHead, Y2Dim - 1 * sz.Height)
        CanvasUGL.Children.Add(lblHead)

        'title at top of the window
        lblTmp = New Label
        lblTmp.Content = Rv(Rno) & " Underground Storage"
        lblTmp.Foreground = System.Windows.Media.Brushes.Gray
        lblTmp.FontFamily = New Windows.Media.FontFamily("Arial Bold")
        lblTmp.FontSize = 24

        lblTmp.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lblTmp.DesiredSize
        X1 = CSng(0.5 * CanvasUGL.Width - 0.5 * sz.Width)
        Y1 = CSng(0.025 * CanvasUGL.Height)
        Canvas.SetLeft(lblTmp, X1)
        Canvas.SetTop(lblTmp, Y1)
        CanvasUGL.Children.Add(lblTmp)

        lblTmp = New Label
        ' UGEncWidth is shown as the on-centre row spacing with one decimal, not in UnitFormat.
        lblTmp.Content = UGShape(Rno) & " Chambers, " & Nb(Rno).ToString & " Rows @ " & Format(UGEncWidth(Rno), "0.#") & "-" & UnitFeet & " o.c."
        lblTmp.Content &= ", " & Format(UGRise(Rno), UnitFormat) & " " & UnitFeet & " x " & Format(UGSpan(Rno), UnitFormat) & " " & UnitFeet & " x " & Format(UGLength(Rno), UnitFormat) & " " & UnitFeet & " (h x w x l)"
        lblTmp.Content &= ". Total Storage = " & Format(TotChStorage(Rno), FormatVol(TotChStorage(Rno))) & " " & UnitVol
        lblTmp.Foreground = System.Windows.Media.Brushes.Gray
        lblTmp.FontFamily = New Windows.Media.FontFamily("Arial")
        lblTmp.FontSize = 18
        lblTmp.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        ' Y1 must be advanced before sz is overwritten, because this step uses the title's height
        ' to place this line below it.
        Y1 = CSng(Y1 + sz.Height * 1.15)
        sz = lblTmp.DesiredSize
        X1 = CSng(0.5 * CanvasUGL.Width - 0.5 * sz.Width)
        Canvas.SetLeft(lblTmp, X1)
        Canvas.SetTop(lblTmp, Y1)
        CanvasUGL.Children.Add(lblTmp)

        lblTmp = New Label
        If Header(Rno) Then
            lblTmp.Content = "*Total Storage includes stone encasement, chambers & headers. Plan layout for hydraulic design only. Not for construction."
        Else
            lblTmp.Content = "*Total Storage includes stone encasement & chambers. Plan layout for hydraulic design only. Not for construction."
        End If
        lblTmp.Foreground = System.Windows.Media.Brushes.Gray
        lblTmp.FontFamily = New Windows.Media.FontFamily("Arial Italic")
        lblTmp.FontSize = 11
        lblTmp.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = lblTmp.DesiredSize
        Y1 = CSng(0.99 * CanvasUGL.Height - sz.Height)
        X1 = CSng(CanvasUGL.Width * 0.005)
        Canvas.SetLeft(lblTmp, X1)
        Canvas.SetTop(lblTmp, Y1)
        CanvasUGL.Children.Add(lblTmp)

        Dim Plan As New TextBlock
        Plan.Text = "Plan"
        ' The mouse-down handler tests these names to switch views, so renaming either one breaks
        ' the toggle.
        Plan.Name = "Plan"
        Plan.Cursor = System.Windows.Input.Cursors.Hand
        Plan.IsHitTestVisible = True
        ' The label of the current view is drawn light and the other one dark.
        If SectionView Then
            Plan.Foreground = Brushes.DarkGray
        Else
            Plan.Foreground = Brushes.LightGray
        End If
        Plan.FontFamily = New Windows.Media.FontFamily("Arial Bold")
        Plan.FontSize = 18
        Plan.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = Plan.DesiredSize
        ' Plan is placed to end left of the canvas centre and Section to start right of it, each
        ' with a gap of 0.2 of its own width.
        X1 = CSng(CanvasUGL.Width * 0.5)
        Y1 = CSng(CanvasUGL.Height * 0.9)
        Canvas.SetLeft(Plan, X1 - sz.Width * 1.2)
        Canvas.SetTop(Plan, Y1)
        CanvasUGL.Children.Add(Plan)

        Dim Section As New TextBlock
        Section.Text = "Section"
        Section.Name = "Section"
        Section.Cursor = System.Windows.Input.Cursors.Hand
        Section.IsHitTestVisible = True
        If SectionView Then
            Section.Foreground = Brushes.LightGray
        Else
            Section.Foreground = Brushes.DarkGray
        End If
        Section.FontFamily = New Windows.Media.FontFamily("Arial Bold")
        Section.FontSize = 18
        Section.Measure(New System.Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        sz = Section.DesiredSize
        Canvas.SetLeft(Section, X1 + sz.Width * 0.2)
        Canvas.SetTop(Section, Y1)
        CanvasUGL.Children.Add(Section)


        Exit Sub

    End Sub

    'called in response to clicking on canvas. Used to toggle between Plan and Section views
    Private Sub CanvasUGL_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles CanvasUGL.MouseDown

        Dim HitPath As HitTestResult

        'get mouse position, detect if mouse is over one of the view labels
        MousePoint = Mouse.GetPosition(CanvasUGL)
        HitPathName = ""

        HitPath = VisualTreeHelper.HitTest(CanvasUGL, MousePoint)
        ' Only an exact TextBlock hit counts, and only the names "Plan" and "Section" change the
        ' view.
        If HitPath.VisualHit.GetType Is GetType(TextBlock) Then
            HitPathName = CStr(HitPath.VisualHit.GetValue(FrameworkElement.NameProperty))
            'if clicked on Plan then set SectionView=false
            If HitPathName = "Plan" Then
                SectionView = False
                ' Clearing the editing flag lets the redraw recompute plotting limits for the new
                ' view.
                IsEditingUGLay = False
                ' The plan is redrawn with the manufacturer layout or the generic layout,
                ' depending on UGByManuf.
                If UGByManuf(Rno) Then
                    DrawUGLayout()
                Else
                    DrawUGGenericLayout()
                End If
                'If clicked on Section then set SectionView=true
            ElseIf HitPathName = "Section" Then
                IsEditingUGLay = False
                SectionView = True
                DrawUGSection()
            End If
        End If

    End Sub

    Private Sub CanvasUGL_MouseMove(sender As Object, e As MouseEventArgs) Handles CanvasUGL.MouseMove

        'update the mouse location
        MousePoint = Mouse.GetPosition(CanvasUGL)
        ' X is converted from canvas pixels to world units with the current plotting limits.
        UgXAxisLabel.Content = "X = " & Format(XWorldUGL(CSng(MousePoint.X)), UnitFormat) & " " & UnitFeet
        ' In section view the Y readout is offset by the encasement elevation, or by the invert
        ' when there is no stone, so it reads as an elevation. Plan Y is shown unshifted.
        If SectionView Then
            If UGByManuf(Rno) Then
                UgYAxisLabel.Content = "Y = " & Format(YWorldUGL(CSng(MousePoint.Y)) + UGEncElev(Rno), UnitFormat) & " " & UnitFeet
            Else
                If UGEncasement(Rno) Then
                    UgYAxisLabel.Content = "Y = " & Format(YWorldUGL(CSng(MousePoint.Y)) + UGEncElev(Rno), UnitFormat) & " " & UnitFeet
                Else
                    UgYAxisLabel.Content = "Y = " & Format(YWorldUGL(CSng(MousePoint.Y)) + UGInv(Rno), UnitFormat) & " " & UnitFeet
                End If
            End If
        Else
            UgYAxisLabel.Content = "Y = " & Format(YWorldUGL(CSng(MousePoint.Y)), UnitFormat) & " " & UnitFeet
        End If

    End Sub

#End Region


End Class
