' Draws imported DXF linework and TIN triangle meshes onto the plan canvas, and puts the window
' back into an empty new-project state. Each drawing method converts map coordinates to canvas
' coordinates with XCanvas and YCanvas, builds one geometry for the whole layer and adds one new
' Path to Canvas1. NewProject clears Canvas1, re-adds the reused overlay shapes, rebuilds the
' input grids and resets the extents. Any layer drawn before NewProject runs is removed, so the
' drawing methods must be called after it. The remaining handlers fill per-line and per-inlet
' defaults and run the computation.
Imports C1.WPF.FlexGrid
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Resources
Imports System.Globalization

Partial Public Class MainWindow
    Inherits System.Windows.Window

    'Reverse pipe inputs

    '*********************************************************************************
    'Global Variable Section
    '*********************************************************************************

    'Boundaries of Screen in Map Coords

    Sub DrawDXFBackground()
        ' Nothing is drawn unless DXFBackOn is set; the whole body sits in a Try so a failure
        ' still restores the cursor and shows the message.
        If DXFBackOn Then
            Try
                Dim Llop As Integer
                Dim y1 As Double = 0.0
                Dim X2 As Double = 0.0
                Dim y2 As Double = 0.0
                Dim X1 As Double = 0.0
                ' Each call creates a new Path and adds it to Canvas1; sData is cleared here even
                ' though this version builds the geometry directly.
                DXFPath = New System.Windows.Shapes.Path
                sData = ""
                DXFPath.Name = "DXFPath"
                'Plot only lines
                If UBound(DXFL, 2) > 32000 Then
                    ' At most 32000 segments are drawn (50000 lines in DXFL gives 32000), and
                    ' column 0 is skipped. Rows 1 to 4 of each column hold X1, Y1, X2, Y2 in map
                    ' coordinates.
                    Llop = 32000
                Else
                    Llop = UBound(DXFL, 2)
                End If
                ' A darker, thicker stroke is used when a visible TIN surface lies under the
                ' linework.
                If SurfaceON And TINVisibility.IsChecked Then
                    DXFPath.Stroke = Brushes.DarkSlateGray
                    DXFPath.StrokeThickness = 2
                Else
                    DXFPath.Stroke = Brushes.Gray
                    DXFPath.StrokeThickness = 1
                End If
                DXFPath.Fill = Canvas1.Background
                'Using Geometry
                Dim geometry As New System.Windows.Media.StreamGeometry()
                ' Every figure below is begun with isFilled False, so only strokes are rendered
                ' and the fill rule does not change the drawing.
                geometry.FillRule = FillRule.EvenOdd
                ' The wait cursor is cleared after the Path is added, and again in the Catch.
                Mouse.OverrideCursor = Cursors.Wait


                ' The context must be disposed at the end of the Using block before the geometry
                ' is frozen and assigned.
                Using ctx As StreamGeometryContext = geometry.Open()

                    For X As Integer = 1 To Llop
                        X1 = XCanvas(DXFL(1, X))
                        y1 = YCanvas(DXFL(2, X))
                        X2 = XCanvas(DXFL(3, X))
                        y2 = YCanvas(DXFL(4, X))
                        ' Each line segment is its own open figure, so separate segments are never
                        ' joined to each other.
                        ctx.BeginFigure(New System.Windows.Point(X1, y1), False, False)
                        ctx.LineTo(New System.Windows.Point(X2, y2), True, True)

                    Next
                    'Plot Arcs
                    Dim RadX As Double
                    Dim RadY As Double
                    Dim A3X As Double
                    Dim A3y As Double
                    Dim TotalDeflA As Double
                    Dim IsItLarge As Boolean
                    ' Arcs get the same 32000 cap, starting again from column 1.
                    If UBound(DXFA, 2) > 32000 Then
                        Llop = 32000
                    Else
                        Llop = UBound(DXFA, 2)
                    End If

                    For A As Integer = 1 To Llop
                        ' DXFA rows are centre X, centre Y, radius, start angle and end angle in
                        ' degrees. Both endpoints are computed in map units. For example, centre
                        ' (100,50), radius 10 and start 90 give a start point of (100,60).
                        A3X = (DXFA(1, A) + (DXFA(3, A) * Math.Cos((DXFA(4, A) * Math.PI / 180))))
                        A3y = (DXFA(2, A) + (DXFA(3, A) * Math.Sin((DXFA(4, A) * Math.PI / 180))))
                        X2 = (DXFA(1, A) + (DXFA(3, A) * Math.Cos((DXFA(5, A) * Math.PI / 180))))
                        y2 = (DXFA(2, A) + (DXFA(3, A) * Math.Sin((DXFA(5, A) * Math.PI / 180))))
                        ' The radius is converted to canvas units by subtracting two XCanvas
                        ' values, so it follows the current zoom. The same value is reused for Y.
                        RadX = Math.Abs(XCanvas(DXFA(1, A) + DXFA(3, A)) - XCanvas(DXFA(1, A)))
                        RadY = RadX

                        ' The endpoints computed in map units are converted to canvas units only
                        ' here, reusing X2 and y2 in place.
                        X1 = XCanvas(A3X)
                        y1 = YCanvas(A3y)
                        X2 = XCanvas(X2)
                        y2 = YCanvas(y2)
                        ' The sweep is end minus start. Start 300 and end 30 give -270, which
                        ' becomes 90. Equal angles give 360, and y2 is nudged by 0.0001 so that
                        ' the start and end points differ; ArcTo with identical points draws
                        ' nothing.
                        TotalDeflA = (DXFA(5, A) - DXFA(4, A))
                        If TotalDeflA <= 0 Then
                            TotalDeflA = TotalDeflA + 360
                            y2 = y2 + 0.0001
                        End If
                        ' The large-arc flag picks the longer of the two possible arcs. A sweep of
                        ' 90 gives a small arc and 270 gives a large one.
                        Select Case TotalDeflA
                            Case Is >= 180
                                IsItLarge = True
                            Case Else
                                IsItLarge = False
                        End Select

                        '1 Place pen at Arc Start
                        ctx.BeginFigure(New System.Windows.Point(X1, y1), False, False)
                        '2 Create Arc
                        ctx.ArcTo(New System.Windows.Point(X2, y2), New System.Windows.Size(RadX, RadY), TotalDeflA, IsItLarge, System.Windows.Media.SweepDirection.Counterclockwise, True, False)
                    Next
                End Using

                ' Freezing makes the finished geometry read-only before it is handed to the Path.
                geometry.Freeze()
                DXFPath.Data = geometry
                Canvas1.Children.Add(DXFPath)
                Mouse.OverrideCursor = Nothing
            Catch ex As Exception
                ' The cursor is restored here so that an exception does not leave the wait cursor
                ' in place.
                Mouse.OverrideCursor = Nothing
                MsgBox(ex.Message)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Produces the same lines and arcs as path-markup text parsed once at the end. Fixed gray
    ''' styling is used and hit testing is turned off. Numbers are written with the invariant
    ''' culture so that the decimal separator is always a period; a comma separator would split
    ''' numbers in the markup.
    ''' </summary>
    Sub DrawDXFBackgroundOld()
        If DXFBackOn Then
            Dim Llop As Integer
            Dim y1 As Double = 0.0
            Dim X2 As Double = 0.0
            Dim y2 As Double = 0.0
            Dim X1 As Double = 0.0
            DXFPath = New System.Windows.Shapes.Path
            sData = ""
            DXFPath.Name = "DXFPath"
            'Plot only lines
            If UBound(DXFL, 2) > 32000 Then
                Llop = 32000
            Else
                Llop = UBound(DXFL, 2)
            End If

            DXFPath.Stroke = Brushes.Gray
            DXFPath.StrokeThickness = 1
            DXFPath.Fill = Canvas1.Background
            Try
                ' Each segment appends an M (move) and an L (line) pair, so every line starts a
                ' new subpath.
                For CursorX = 1 To Llop
                    X1 = XCanvas(DXFL(1, CursorX))
                    y1 = YCanvas(DXFL(2, CursorX))
                    X2 = XCanvas(DXFL(3, CursorX))
                    y2 = YCanvas(DXFL(4, CursorX))
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(y1, CultureInfo.InvariantCulture)  'Move Start
                    sData = sData & " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(y2, CultureInfo.InvariantCulture)
                Next
                'Plot Arcs
                Dim RadX As Double
                Dim RadY As Double
                Dim A3X As Double
                Dim A3y As Double
                Dim TotalDeflA As Double
                ' An Integer is used here because the markup expects the large-arc flag as 0 or 1.
                Dim IsItLarge As Integer
                If UBound(DXFA, 2) > 32000 Then
                    Llop = 32000
                Else
                    Llop = UBound(DXFA, 2)
                End If
                IsItLarge = 0

                CursorX = 1

                ' The arc geometry here matches DrawDXFBackground: same sweep wrap, same 0.0001
                ' nudge and same 180-degree large-arc rule.
                Do While CursorX <= Llop
                    'Arc starting and ending points
                    A3X = (DXFA(1, CursorX) + (DXFA(3, CursorX) * Math.Cos((DXFA(4, CursorX) * Math.PI / 180))))
                    A3y = (DXFA(2, CursorX) + (DXFA(3, CursorX) * Math.Sin((DXFA(4, CursorX) * Math.PI / 180))))
                    X2 = (DXFA(1, CursorX) + (DXFA(3, CursorX) * Math.Cos((DXFA(5, CursorX) * Math.PI / 180))))
                    y2 = (DXFA(2, CursorX) + (DXFA(3, CursorX) * Math.Sin((DXFA(5, CursorX) * Math.PI / 180))))
                    'Radii
                    RadX = Math.Abs(XCanvas(DXFA(1, CursorX) + DXFA(3, CursorX)) - XCanvas(DXFA(1, CursorX)))
                    RadY = RadX
                    X1 = XCanvas(A3X)
                    y1 = YCanvas(A3y)
                    X2 = XCanvas(X2)
                    y2 = YCanvas(y2)
                    TotalDeflA = (DXFA(5, CursorX) - DXFA(4, CursorX))
                    If TotalDeflA <= 0 Then
                        TotalDeflA = TotalDeflA + 360
                        y2 = y2 + 0.0001
                    End If
                    Select Case TotalDeflA
                        Case Is >= 180
                            IsItLarge = 1
                        Case Else
                            IsItLarge = 0
                    End Select
                    'Move to Arc start
                    sData = sData & " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(y1, CultureInfo.InvariantCulture)
                    'Arc to Arc End
                    sData = sData & " A " & Convert.ToString(RadX, CultureInfo.InvariantCulture) & "," & Convert.ToString(RadY, CultureInfo.InvariantCulture) & "," & Convert.ToString(TotalDeflA, CultureInfo.InvariantCulture) & "," & Convert.ToString(IsItLarge, CultureInfo.InvariantCulture) & ",0," & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(y2, CultureInfo.InvariantCulture)
                    ' The counter is advanced by hand; leaving this out would loop forever on the
                    ' first arc.
                    CursorX = CursorX + 1
                Loop
                ' Parse runs once on the whole string, so one malformed number throws and the
                ' Catch shows the message with nothing added.
                DXFPath.Data = Geometry.Parse(sData)
                Canvas1.Children.Add(DXFPath)
                ' With hit testing off, mouse clicks reach the elements behind the background.
                DXFPath.IsHitTestVisible = False
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If

    End Sub
    '==============TIN Surface=========================================
    Sub DrawTINSurface()
        ' Draws only when the TIN checkbox is ticked and a surface is loaded.
        If TINVisibility.IsChecked And SurfaceON Then
            TinSurfacePath = New System.Windows.Shapes.Path()

            TinSurfacePath.StrokeThickness = 1
            TinSurfacePath.UseLayoutRounding = True

            TINColorP = GetTINColorP()
            TinSurfacePath.Stroke = TINColorP

            Dim x3 As Double
            Dim y3 As Double

            Dim P1 As Integer
            Dim P2 As Integer
            Dim P3 As Integer

            Dim geometry As New System.Windows.Media.StreamGeometry()
            Using ctx As StreamGeometryContext = geometry.Open()
                ' Each TINOrder entry stores three vertex indices in its X, Y and Z fields,
                ' pointing into TINary3d; entry 0 is skipped. Only vertex X and Y are plotted, and
                ' elevation is ignored.
                For i As Integer = 1 To UBound(TINOrder) '2D three points defining each triangle
                    P1 = TINOrder(i).X
                    P2 = TINOrder(i).Y
                    P3 = TINOrder(i).Z

                    CurrentX = XCanvas(TINary3d(P1).X)
                    CurrentY = YCanvas(TINary3d(P1).Y)
                    EndX = XCanvas(TINary3d(P2).X)
                    EndY = YCanvas(TINary3d(P2).Y)
                    x3 = XCanvas(TINary3d(P3).X)
                    y3 = YCanvas(TINary3d(P3).Y)

                    ' Each triangle is an open figure closed by a final LineTo back to the first
                    ' vertex. Edges shared by neighbouring triangles are stroked twice.
                    ctx.BeginFigure(New System.Windows.Point(CurrentX, CurrentY), False, False)
                    ctx.LineTo(New System.Windows.Point(EndX, EndY), True, True)
                    ctx.LineTo(New System.Windows.Point(x3, y3), True, True)
                    ctx.LineTo(New System.Windows.Point(CurrentX, CurrentY), True, True)

                Next
            End Using
            geometry.Freeze()
            TinSurfacePath.Data = geometry
            Canvas1.Children.Add(TinSurfacePath)
        End If
    End Sub
    ''' <summary>
    ''' Same as DrawTINSurface but for the second surface, using its own checkbox, colour and
    ''' arrays. It assigns the same TinSurfacePath field, so after both draws the field refers to
    ''' this Path.
    ''' </summary>
    Sub DrawTINSurfaceEx()
        If TINVisibilityEx.IsChecked And SurfaceONEx Then
            TinSurfacePath = New System.Windows.Shapes.Path()

            TinSurfacePath.StrokeThickness = 1
            TinSurfacePath.UseLayoutRounding = True

            TINColorEx = GetTINColorEx()
            TinSurfacePath.Stroke = TINColorEx

            Dim x3 As Double
            Dim y3 As Double

            Dim P1 As Integer
            Dim P2 As Integer
            Dim P3 As Integer

            Dim geometry As New System.Windows.Media.StreamGeometry()
            Using ctx As StreamGeometryContext = geometry.Open()
                For i As Integer = 1 To UBound(TINOrderEx) '2D three points defining each triangle
                    P1 = TINOrderEx(i).X
                    P2 = TINOrderEx(i).Y
                    P3 = TINOrderEx(i).Z

                    CurrentX = XCanvas(TINary3dEx(P1).X)
                    CurrentY = YCanvas(TINary3dEx(P1).Y)
                    EndX = XCanvas(TINary3dEx(P2).X)
                    EndY = YCanvas(TINary3dEx(P2).Y)
                    x3 = XCanvas(TINary3dEx(P3).X)
                    y3 = YCanvas(TINary3dEx(P3).Y)

                    ctx.BeginFigure(New System.Windows.Point(CurrentX, CurrentY), False, False)
                    ctx.LineTo(New System.Windows.Point(EndX, EndY), True, True)
                    ctx.LineTo(New System.Windows.Point(x3, y3), True, True)
                    ctx.LineTo(New System.Windows.Point(CurrentX, CurrentY), True, True)

                Next
            End Using
            geometry.Freeze()
            TinSurfacePath.Data = geometry
            Canvas1.Children.Add(TinSurfacePath)
        End If
    End Sub


    Sub NewProject()
        ' StartUp and GetRtnP run before every reset below, so any of these fields they set are
        ' overwritten afterwards.
        StartUp()
        GetRtnP()

        LastLineNo = 0
        LbIndex = 0
        RepFirst = 0 'Report Start
        RepLast = 0 'Report End
        RepStep = 1 'Report Every d ft
        SwsFilename = ""
        SwsFilePath = ""
        StmFilename = ""
        StmFilePath = ""
        C3DSTMFileVersion = 0
        Hydraflow = False
        DivExist = False
        ' LastLineNo was just set to 0, so DaOffset becomes a single-element array.
        ReDim DaOffset(LastLineNo)
        CrossEnd = 0
        ImEditingCrossing = False
        ImAddingCrossing = False
        StillCrossEditing = False
        Crossing.DoTheyCrash = False
        CrossLine.Visibility = Windows.Visibility.Hidden
        Crossing.Exist = False
        Crossing.Id = ""
        Crossing.X1 = 0
        Crossing.Y1 = 0
        Crossing.X2 = 0
        Crossing.Y2 = 0
        Crossing.Z1 = 0
        Crossing.Z2 = 0
        Crossing.Shape = 0
        Crossing.Wid = 0
        Crossing.Ht = 0
        ' This clears indices 0 to MaxSelections, so SelSet must have at least MaxSelections + 1
        ' elements.
        Array.Clear(SelSet, 0, MaxSelections + 1)
        '======================================================================
        ' Profile Editors
        IsEditingProfile = False
        IsEditingSurface = False
        LeaderLabEdited = False
        ProfFontScale = 0
        UserScx = 0
        UserScy = 0
        ProfReversed = False
        SetupProfilesList()
        ' The saved selection sets and profile names are redimensioned, which discards their
        ' contents.
        ReDim SelSetSaved(MaxSelections, MaxSavedProfiles)
        ReDim ProfName(MaxSavedProfiles)
        ButUndo.IsEnabled = False
        ButRedo.IsEnabled = False
        ButLinesNext.IsEnabled = False
        ButLinesPrev.IsEnabled = False
        ReverseInputs = False
        ' The tooltip text and the unrotated order image both describe the default upstream
        ' direction set by ReverseInputs = False.
        ButReversePipes.ToolTip = "Reverse inputs to work downstream" & vbCr & "Currently working upstream (default)"
        OrderImage.RenderTransformOrigin = New Point(0.5, 0.5)
        OrderImage.RenderTransform = New RotateTransform(0.0)
        '======================================================================
        'Reverse pipe inputs
        IeDnRow = 13
        IeUpRow = 15
        GeDnRow = 19
        GeUpRow = 20
        '======================================================================
        LineNo = 0
        ' The grids are rebuilt only after the counters are zeroed, so they start empty.
        SetupResultsInputGrid()
        SetupRunoffInputGrid()
        SetupInletsInputGrid()
        SetupPipesInputGrid()
        SetupCrossingInputGrid()
        UpdateLinesInputGrid()
        UpdateCrossingInputGrid()
        SetInputTabs(0)
        ClearBackground()
        DrawingExtents()
        '======================================================================
        ' Set up Plan Screen
        MapxMax = xMax
        MapxMin = xMin
        MapyMax = yMax
        MapyMin = yMin
        SetDx = MapxMax - MapxMin
        'Line Labels
        UDefLabScaleFactor = 1
        SetDxLab = xMax - xMin

        ' Clearing the canvas also removes the reused overlay shapes, so they are added again and
        ' hidden until needed.
        Canvas1.Children.Clear()
        'Add Snap Circle
        Canvas1.Children.Add(SnapCir)
        'Add Divider Circle to Canvas1
        Canvas1.Children.Add(DivCir)
        Canvas1.Children.Add(DivLb)
        SnapCir.Visibility = Windows.Visibility.Hidden
        DivCir.Visibility = Windows.Visibility.Hidden
        DivLb.Visibility = Windows.Visibility.Hidden
        'Add Selection Rectangle
        Canvas1.Children.Add(SelRectDrag)
        SelRectDrag.Visibility = Windows.Visibility.Hidden
        ImAddingLines = False
        ImAddingDrainArea = False
        DrawingDrainArea = False
        DAPointCount = 0
        ImAddingChannel = False
        ImAddingControlPt = False
        ImMoving = False
        ImEditing = False
        ImEditingCrossing = False
        ImAddingTextBox = False
        ImEditingText = False
        Canvas1.Cursor = Cursors.Arrow
        ' The other two canvases are cleared as well, so no leftover drawing survives the reset.
        Canvas2.Children.Clear()
        Canvas3.Children.Clear()
        PlanTab.IsSelected = True

        ' With LastLineNo at 0, the format "##0" still prints "0".
        StatusBarNoLines.Text = "Total Lines = " & Format(LastLineNo, "##0")
        StatusBarDx.Text = ""
        StatusBarDy.Text = ""
        DrArea.Text = ""
        StatusBarProjTitle.Text = "Enter Project Name..."
        LabelILineNo.Content = "Line 0"
        ' The placeholder prompt becomes the project title until the user enters a name.
        ProjTitle = StatusBarProjTitle.Text
        SetWindowTitle()
        CutFill.Visibility = Windows.Visibility.Collapsed
        ' If a surface is loaded during a line import, it is kept and the extents are fitted to
        ' the TIN. Otherwise both surfaces are cleared and the extents are recomputed before the
        ' redraw.
        If SurfaceON Or SurfaceONEx Then
            If ImportingLines Then
                DrawingExtentsTIN()
                RefreshPlan()
            Else
                ClearTINSurface()
                ClearTINSurfaceEx()
                DrawingExtents()
                RefreshPlan()
            End If
        End If

    End Sub
    ''' <summary>
    ''' The save dialog runs first; NewProject then resets the project whatever the dialog returns.
    ''' </summary>
    Private Sub MenuNew_Click(sender As Object, e As RoutedEventArgs) Handles MenuNew.Click
        SaveProjectDialog()
        NewProject()
    End Sub
    ''' <summary>
    ''' Fills defaults for line Z. The downstream ground elevation is copied from EndElevations at
    ''' DnsLn(Z), so the downstream link must already be set to a valid index.
    ''' </summary>
    Private Sub SetLineDefaults(ByVal Z As Integer)
        BaseNodeCount(Z) = 1
        ManningN(Z) = DPipeNv
        'Set ground elevation to downstream ground elev.
        GroundElevationDown(Z) = EndElevations(DnsLn(Z))
        Benching(Z) = DBenching
    End Sub
    ''' <summary>
    ''' Inlet type 6 gets InlSag 0 and every other type gets 1. For example, a default type of 6
    ''' gives 0. The inlet's downstream line is copied from DnsLn(Z).
    ''' </summary>
    Private Sub SetInletDefaults(ByVal Z As Integer)
        Inltype(Z) = DefaultInletType
        Select Case Inltype(Z)
            Case 6 'Sag
                InlSag(Z) = 0
            Case Else 'All others
                InlSag(Z) = 1
        End Select
        DnInl(Z) = DnsLn(Z)
        InL(Z) = DInletLength
        InTh(Z) = DThroatHt
        GArea(Z) = DGrateArea
        GtW(Z) = DGrateWidth
        GtL(Z) = DGrateLength
        InSx(Z) = DefaultSx
        InSw(Z) = DefaultSw
        InGw(Z) = DGutterWidth
        DepInl(Z) = DDepressed
        GutterNv(Z) = DGutterNv

    End Sub


    ''' <summary>
    ''' After the computation, the reset options are unticked, the hold-outfall option is disabled
    ''' and CAP1Rad is selected again.
    ''' </summary>
    Private Sub btnRun_Click(sender As Object, e As RoutedEventArgs) Handles btnRun.Click
        GoCompute()
        ResetInvChk.IsChecked = False
        HoldOutfallInvChk.IsEnabled = False
        ResetPipeSizeChk.IsChecked = False
        CAP1Rad.IsChecked = True
    End Sub

End Class
