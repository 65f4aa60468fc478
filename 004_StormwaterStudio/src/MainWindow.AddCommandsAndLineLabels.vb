' Starts the plan-view edit modes for adding Lines and drawing a Drainage Area. It also draws the
' temporary junction markers and translucent drainage polygons shown while those modes run, and
' places the rotated line-number, Line ID and inlet labels and the Line ID leaders on Canvas1. The
' two button handlers share the ImAddingLines, ImAddingChannel, ImAddingControlPt and
' ImAddingDrainArea flags, the selected LineNo and SelSet, and each calls SaveUndo before any
' model array is cleared. Both handlers remove the normal junction graphics and call
' AddTempJunctions for every Line before RefreshPlanEditing. Label placement converts model
' coordinates with XCanvas/YCanvas and scales sizes by Canvas1.Width over xMax minus xMin.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.Win32
Imports Microsoft.Windows.Controls.Ribbon
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

#Region "LineSelect and AddNew Section"

    ''' <summary>
    ''' Acts as a toggle. A press while drawing (DrawingDrainArea) or with no Lines ends the mode;
    ''' otherwise it clears LineNo's drainage area and enters ImAddingDrainArea mode. While another
    ''' add mode is running, the press does nothing.
    ''' </summary>
    Private Sub ButtonAddDa_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddDa.Click
        Dim AnswerDumpDA As Object
        'terminate cmd if already in progress
        If ImAddingLines Or ImAddingChannel Or ImAddingControlPt Or ImAddingChannel Then Exit Sub
        ' Ending the mode clears the add flags and restores the arrow cursor; the polygon just
        ' drawn is kept only if it reached at least three points.
        If LastLineNo < 1 Or DrawingDrainArea Then                 'if no Lines have been defined yet, terminate
            ImAddingDrainArea = False
            DrawingDrainArea = False
            ImAddingLines = False
            ImAddingChannel = False
            Canvas1.Cursor = Cursors.Arrow
            ' Fewer than three points cannot enclose an area, so Area, the running point count and
            ' every slot 0 to MaxDAPts of LineNo's polygon are zeroed.
            If DAPointCount < 3 Then                        'discard drainage area
                Area(LineNo) = 0
                DAPointCount = 0
                For CursorX = 0 To MaxDAPts
                    DrainArea(LineNo, CursorX).X = 0
                    DrainArea(LineNo, CursorX).Y = 0
                Next
            End If
        Else
            ' Slot 0 of DrainArea holds the polygon's point count in X, as AddTempDrainageAreas
            ' also reads it, so a value above 2 means a drawn area already exists.
            If DrainArea(LineNo, 0).X > 2 Then  'Check for existing drainage area
                Msg = "Replace existing drainage area?"
                AnswerDumpDA = MessageBox.Show(Msg, "Draw Drainage Area", MessageBoxButton.YesNo, MessageBoxImage.Question)
                Select Case AnswerDumpDA
                    Case MessageBoxResult.No
                        Exit Sub
                End Select
            End If
            ' When drainage display was off it is only switched on here and the line-selection
            ' checks below are not made; when it was already on, a single selected Line is
            ' required.
            If MenuShowDrainage.IsChecked = False Then
                MenuShowDrainage.IsChecked = True
            Else
                If LineNo = 0 Then
                    Msg = "You must first select a Line to add this Drainage Area to"
                    MessageBox.Show(Msg, "Draw Drainage Area", MessageBoxButton.OK)
                    Exit Sub
                ElseIf SelSet(2) > 0 Then
                    Msg = "You must first select a Single Line to add this Drainage Area to"
                    MessageBox.Show(Msg, "Draw Drainage Area", MessageBoxButton.OK)
                    Exit Sub
                End If
            End If
            ' The snapshot is taken before the old polygon and composite rows are cleared, so Undo
            ' can bring them back.
            SaveUndo()
            ' The old polygon is wiped so new points start from slot 1 with a zero count.
            If DrainArea(LineNo, 0).X > 2 Then
                Area(LineNo) = 0
                DAPointCount = 0
                For ConnectingScanIndex = 0 To MaxDAPts
                    DrainArea(LineNo, ConnectingScanIndex).X = 0
                    DrainArea(LineNo, ConnectingScanIndex).Y = 0
                Next
            End If
            ' Composite sub-area rows 1 to MaxComposite (area, coefficient, description) belong to
            ' the old outline and are reset too; row 0 is not touched.
            For ConnectingScanIndex = 1 To MaxComposite
                CompA(LineNo, ConnectingScanIndex) = 0
                CompRC(LineNo, ConnectingScanIndex) = 0
                CompDesc(LineNo, ConnectingScanIndex) = ""
            Next
            ' Both buttons are disabled while drawing, and the captions are stored in the
            ' undo/redo tooltip arrays at urIndex.
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = False
            ButUndo.ToolTip = "Undo Draw Drainage Area" : ButRedo.ToolTip = "Redo Draw Drainage Area"
            undoToolTip(urIndex) = ButUndo.ToolTip : redoToolTip(urIndex) = ButRedo.ToolTip
            ' Line and channel add modes are cleared so only the drainage-area mode is active.
            ImAddingLines = False : ImAddingChannel = False
            ImAddingDrainArea = True
            '**************************************************************************
            'Remove junctions, redraw only close junctions
            For CursorX = 1 To LastLineNo
                ' Normal junction graphics are swapped for temporary markers; in this mode
                ' AddTempJunctions skips LineNo unless its inlet type is 8, and
                ' DrawGraphicJunctions then draws LineNo's full junction on top.
                RemoveGraphicJunctions(CursorX)
            Next
            For CursorX = 1 To LastLineNo
                AddTempJunctions(CursorX)
            Next
            'draw main junctions last
            DrawGraphicJunctions(LineNo)
            RefreshPlanEditing()
            'add temp drainage areas to indicate area
            For CursorX = 1 To LastLineNo
                ' Stored areas of the Lines are drawn as translucent guides; LineNo's has just
                ' been cleared or had fewer than three points, so it draws nothing.
                AddTempDrainageAreas(CursorX)
            Next
            ' The cursor is hidden while points are picked.
            Canvas1.Cursor = Cursors.None
            Canvas1.ToolTip = "Click to add points. Do not drag." & vbCr & "Click Ok/select or [Esc] when done"
            '**************************************************************************
            InputTab.SelectedIndex = 1
        End If
    End Sub
    ''' <summary>
    ''' Starts the add-Line mode unless the Line count has reached Max; the wording of the limit
    ''' message depends on My.Settings.IsReg.
    ''' </summary>
    Private Sub ButtonAddLine_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddLine.Click
        If LastLineNo >= Max Then
            If My.Settings.IsReg = False Then
                Msg = "Trial verison is limited to " & Max.ToString & " Lines"
            Else
                Msg = "Number of Lines cannot exceed  " & Format(Max, "##0")
            End If
            MessageBox.Show(Msg, "Add New Line", MessageBoxButton.OK, MessageBoxImage.Asterisk)
        Else
            ' Adding Lines is refused while a drainage area is being drawn; this check comes after
            ' the limit test, so the limit message can still appear.
            If ImAddingDrainArea Then Exit Sub
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = False
            ButUndo.ToolTip = "Undo Add Line(s)" : ButRedo.ToolTip = "Redo Add Line(s)"
            undoToolTip(urIndex) = ButUndo.ToolTip : redoToolTip(urIndex) = ButRedo.ToolTip
            ' In a single-line If both statements after Then run only when SelSet(1) is above
            ' zero, deselecting the current Line and redrawing the plan.
            If SelSet(1) > 0 Then LineNo = 0 : RefreshPlan()
            ' Every Line's junction is replaced with a temporary marker; with the drainage flag
            ' off, AddTempJunctions skips none of them.
            For CursorX = 1 To LastLineNo
                RemoveGraphicJunctions(CursorX)
            Next
            For CursorX = 1 To LastLineNo
                AddTempJunctions(CursorX)
            Next
            ImAddingLines = True : ImAddingChannel = False : ImAddingDrainArea = False
            If Crossing.Exist And ImEditingCrossing Then
                SetInputTabs(0)
            End If
            RefreshPlanEditing()
            Canvas1.Cursor = Cursors.None
            ' The drag hint is shown only when the plan has no Lines yet.
            If LastLineNo = 0 Then Canvas1.ToolTip = "Drag Line in upstream direction" & vbCr & "Right-click, Ok or [Esc] when done"
        End If
    End Sub
    ''' <summary>
    ''' Adds one ellipse centred on Line XL's (ReachEndXs, Ycrd) point. Its colour and size depend
    ''' on the mode: light gray at half size when ShowSurface is on, orange at 0.8 for a diversion,
    ''' and 0.6 in drainage mode (red for the selected Line, slate gray otherwise). Otherwise it is
    ''' red at half size.
    ''' </summary>
    Private Sub AddTempJunctions(ByVal XL As Integer)
        'draws MH and names it TempMH(XL) 
        Dim IconTop As Double, IconL As Double
        Dim DAExist As Boolean = True
        ' In drainage mode the selected Line gets no temporary marker, because its full junction
        ' is drawn separately, unless its inlet type is 8.
        If ImAddingDrainArea And XL = LineNo And Not Inltype(XL) = 8 Then Exit Sub
        TempMH = New Ellipse
        TempMH.StrokeThickness = 1
        ' DAExist is always True, so this branch is taken exactly when ShowSurface is True, and it
        ' takes precedence over the diversion and mode colours.
        If ShowSurface = DAExist Then
            TempMH.Stroke = Brushes.LightGray : TempMH.Fill = New SolidColorBrush(Colors.LightGray)
            TempMH.Height = IconHt * 0.5 : TempMH.Width = IconWid * 0.5
        ElseIf IsDiversion(XL) Then
            TempMH.Stroke = Brushes.Orange : TempMH.Fill = Brushes.Orange
            TempMH.Height = IconHt * 0.8 : TempMH.Width = IconWid * 0.8
        ElseIf ImAddingDrainArea Then
            TempMH.Height = IconHt * 0.6 : TempMH.Width = IconWid * 0.6
            If Inltype(XL) = 8 And XL = LineNo Then
                TempMH.Stroke = Brushes.Red : TempMH.Fill = Brushes.Red
            Else
                TempMH.Stroke = Brushes.SlateGray : TempMH.Fill = Brushes.SlateGray
            End If
        Else
            TempMH.Height = IconHt * 0.5 : TempMH.Width = IconWid * 0.5
            TempMH.Stroke = Brushes.Red : TempMH.Fill = Brushes.Red
        End If
        TempMH.Name = "TMH" & Format(XL, "000")
        ' Subtracting half the height and width centres the ellipse, since Canvas positions set
        ' the top-left corner.
        IconTop = YCanvas(Ycrd(XL)) - 0.5 * TempMH.Height
        IconL = XCanvas(ReachEndXs(XL)) - 0.5 * TempMH.Width
        Canvas.SetLeft(TempMH, IconL)
        Canvas.SetTop(TempMH, IconTop)
        Canvas1.Children.Add(TempMH)

    End Sub
    ''' <summary>
    ''' Draws Line L's stored outline as a translucent polygon named TempDA plus three digits;
    ''' nothing is added when fewer than three points are stored.
    ''' </summary>
    Public Sub AddTempDrainageAreas(ByVal L As Integer) 'L = Line Number
        'draw drainage area
        Dim DA As New Polygon
        Dim N As Integer = DrainArea(L, 0).X
        If N > 2 Then
            DA.Name = "TempDA" & Format(L, "000")
            DA.StrokeStartLineCap = PenLineCap.Round : DA.StrokeEndLineCap = PenLineCap.Round
            DA.StrokeThickness = 2
            ' Select Case takes the first matching branch. RC exactly 0 gives YellowGreen at 0.6;
            ' RC up to and including 0.69 uses RC itself as opacity; RC above 0.69 up to 1 gives
            ' SlateGray at 0.75 of RC. Negative or above-1 values fall back to 0.6. E.g. RC 0.5
            ' gives opacity 0.5 and RC 0.9 gives SlateGray at 0.675.
            Select Case RC(L)
                Case 0
                    DA.Fill = Brushes.YellowGreen
                    DA.Stroke = DA.Fill
                    DA.Opacity = 0.6
                Case 0 To 0.69
                    DA.Fill = Brushes.YellowGreen
                    DA.Stroke = DA.Fill
                    DA.Opacity = RC(L)
                Case 0.69 To 1
                    DA.Fill = Brushes.SlateGray
                    DA.Stroke = DA.Fill
                    DA.Opacity = RC(L) * 0.75
                Case Else
                    DA.Fill = Brushes.YellowGreen
                    DA.Stroke = DA.Fill
                    DA.Opacity = 0.6
            End Select
            ' Points are read from slots 1 to N, since slot 0 holds only the count.
            For DAPt = 1 To N
                DA.Points.Add(New Point(XCanvas(DrainArea(L, DAPt).X), YCanvas(DrainArea(L, DAPt).Y)))
            Next
            Canvas1.Children.Add(DA)
        End If
    End Sub

#End Region
#Region "Line Labels"
    ''' <summary>
    ''' Repositions existing labels for Lines BegLn to EndLn in three passes: line-number Labels,
    ''' Line ID TextBlocks and inlet ID TextBlocks. Labels on reaches no longer than five times
    ''' MinLineLength keep their position.
    ''' </summary>
    Public Sub LabelDraw(ByVal BegLn As Integer, ByVal EndLn As Integer)
        Dim Lb As Label
        For ConnectingScanIndex = BegLn To EndLn
            For Each Lb In Canvas1.Children.OfType(Of Label)()
                ' A Label is matched by the numeric value of its content, so the content must be
                ' the Line number itself.
                If Lb.Content <> Nothing And Val(Lb.Content) = ConnectingScanIndex Then
                    If ReachLengths(ConnectingScanIndex) > 5 * MinLineLength Then
                        Dim LabelSize As Size = Lb.DesiredSize
                        ' LabelPos is called once per coordinate; each call recomputes the same
                        ' point and also resets Lb's rotation and visibility.
                        Canvas.SetLeft(Lb, LabelPos(ConnectingScanIndex, LabelSize, Lb).X)
                        Canvas.SetTop(Lb, LabelPos(ConnectingScanIndex, LabelSize, Lb).Y)
                    End If
                End If
            Next
        Next
        '*********************************
        'LineID Label will be drawn if LnId(Z) = 0,0, otherwise it is removed and replaced with leader line
        Dim Tx As New TextBlock
        Dim Pth As New Path
        For ConnectingScanIndex = BegLn To EndLn
            ' A Line ID with no leader point (0,0) is placed beside its Line by LineIdLabelPos;
            ' otherwise this Line's LineLdr path is removed.
            If LnId(ConnectingScanIndex).X = 0 And LnId(ConnectingScanIndex).Y = 0 Then
                For Each Tx In Canvas1.Children.OfType(Of TextBlock)()
                    If Tx.Name.StartsWith("LineID") And Tx.Text <> Nothing Then
                        If Tx.Text = LId(ConnectingScanIndex) And ReachLengths(ConnectingScanIndex) > 5 * MinLineLength Then
                            Dim TextSize As Size = Tx.DesiredSize
                            Canvas.SetLeft(Tx, LineIdLabelPos(ConnectingScanIndex, TextSize, Tx).X)
                            Canvas.SetTop(Tx, LineIdLabelPos(ConnectingScanIndex, TextSize, Tx).Y)
                        End If
                    End If
                Next
            Else
                For Each Pth In Canvas1.Children.OfType(Of Path)()
                    If Pth.Name = "LineLdr" & Format(ConnectingScanIndex, "000") Then
                        ' Leaving the loop right after Remove is needed because enumerating
                        ' Canvas1.Children after changing it throws; only the first matching path
                        ' is removed.
                        Canvas1.Children.Remove(Pth)
                        Exit For
                    End If
                Next
            End If
        Next
        'draw Junction labels
        'Jct ID or INV ID for inverted Inlets (same as Dwnstr Junct Ln)
        Dim JLbl As TextBlock
        For ConnectingScanIndex = BegLn To EndLn
            ' Inlet labels follow the same rule: with InId at (0,0) the TextBlock matching InLid
            ' is placed by InletLabelPos; otherwise the JnctLdr path is removed.
            If InId(ConnectingScanIndex).X = 0 And InId(ConnectingScanIndex).Y = 0 Then 'No leader point specified: in upstream direction 
                For Each JLbl In Canvas1.Children.OfType(Of TextBlock)()
                    If JLbl.Name.StartsWith("InlID") And JLbl.Text <> Nothing Then
                        If JLbl.Text = InLid(ConnectingScanIndex) And ReachLengths(ConnectingScanIndex) > 5 * MinLineLength Then
                            Dim TextSize As Size = JLbl.DesiredSize
                            Canvas.SetLeft(JLbl, InletLabelPos(ConnectingScanIndex, TextSize, JLbl).X)
                            Canvas.SetTop(JLbl, InletLabelPos(ConnectingScanIndex, TextSize, JLbl).Y)
                        End If
                    End If
                Next
            Else
                For Each Pth In Canvas1.Children.OfType(Of Path)()
                    If Pth.Name = "JnctLdr" & Format(ConnectingScanIndex, "000") Then
                        ' The loop is again left before the changed collection is enumerated
                        ' further.
                        Canvas1.Children.Remove(Pth)
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the canvas top-left point for Line Xx's number Label. It starts at the reach
    ''' midpoint and steps back half the text width along the line. It then steps sideways by the
    ''' text height and by a pipe clearance rAB. It also rotates Lb and sets its visibility.
    ''' </summary>
    Public Function LabelPos(ByVal Xx As Integer, ByVal TxtSize As Size, ByVal Lb As Label) As Point
        'Xx = Line Number
        Dim Bx As Point
        Dim rAB As Single
        Dim Xcrd1 As Single, Ycrd1 As Single
        Dim rAngle As Single
        'Postion in center of line
        Xcrd1 = ReachEndXs(Xx) - (ReachEndXs(Xx) - ReachStartXs(Xx)) * 0.5
        Xcrd1 = XCanvas(Xcrd1)
        Ycrd1 = Ycrd(Xx) - (Ycrd(Xx) - YcrdD(Xx)) * 0.5
        Ycrd1 = YCanvas(Ycrd1)
        ' The bearing is folded into (-90, 90] so text never reads upside down: 135 becomes -45
        ' and -120 becomes 60.
        Select Case Bearing(Xx)
            Case Is <= -90
                rAngle = Bearing(Xx) + 180
            Case Is > 90
                rAngle = Bearing(Xx) - 180
            Case Else
                rAngle = Bearing(Xx)
        End Select
        'rotate Line Number to be centered on line and offset to be centered against the pipe
        Xcrd1 = Xcrd1 - Math.Abs(0.5 * TxtSize.Width * Math.Cos(rAngle * Math.PI / 180))
        ' Together with the X shift above, this moves the origin half the text width back along
        ' the rotated baseline; Abs keeps the X shift leftward in every case.
        Ycrd1 = Ycrd1 - 0.5 * TxtSize.Width * Math.Sin(rAngle * Math.PI / 180)
        ' The sideways step by the text height uses the original bearing, not the folded angle:
        ' -180 to -90, 0 to 90 and all other bearings each use their own sign pattern.
        Select Case Bearing(Xx)
            Case -180 To -90  'reverse rotate
                Xcrd1 = Xcrd1 + Math.Abs(TxtSize.Height * Math.Cos((rAngle + 90) * Math.PI / 180))
                Ycrd1 = Ycrd1 - TxtSize.Height * Math.Sin((rAngle + 90) * Math.PI / 180)
            Case 0 To 90
                Xcrd1 = Xcrd1 + Math.Abs(TxtSize.Height * Math.Cos((rAngle - 90) * Math.PI / 180))
                Ycrd1 = Ycrd1 - Math.Abs(TxtSize.Height * Math.Sin((rAngle - 90) * Math.PI / 180))
            Case Else
                Xcrd1 = Xcrd1 - Math.Abs(TxtSize.Height * Math.Cos((rAngle + 90) * Math.PI / 180))
                Ycrd1 = Ycrd1 - TxtSize.Height * Math.Sin((rAngle + 90) * Math.PI / 180)
        End Select
        ' rAB is the clearance in model units. LType 3 adds twice InSx times PRise to PSpan. An
        ' overtopping weir (inlet type 7) longer than the span uses half the weir length plus one
        ' foot converted by SiFeetFactor.
        If LType(Xx) = 3 Then
            rAB = PSpan(Xx) + 2 * (InSx(Xx) * PRise(Xx))
        ElseIf Inltype(Xx) = 7 And WeirOvertop(Xx) = 1 And WeirLen(Xx) > PSpan(Xx) Then
            rAB = WeirLen(Xx) / 2 + 1 * SiFeetFactor
        Else
            rAB = PSpan(Xx)
        End If
        ' The clearance is clamped to at least 1 model unit before scaling.
        If rAB < 1 Then rAB = 1 'minimum span is 1ft
        If Inltype(Xx) = 7 And WeirOvertop(Xx) = 1 And WeirLen(Xx) > PSpan(Xx) Then
            ' Canvas1.Width / (xMax - xMin) is pixels per model unit, and the non-weir case also
            ' multiplies by half of BaseNodeCount. E.g. span 2, BaseNodeCount 1, width 1000 px
            ' over 500 units gives 2 × 1 × 0.5 × 2 = 2 px.
            rAB = rAB * Me.Canvas1.Width / (xMax - xMin)
        Else
            rAB = rAB * BaseNodeCount(Xx) * 0.5 * Me.Canvas1.Width / (xMax - xMin)
        End If
        'reverse rotate
        Select Case Bearing(Xx)
            ' The second sideways step, by rAB, uses the same three sign patterns as the
            ' text-height step.
            Case -180 To -90
                Xcrd1 = Xcrd1 + Math.Abs(rAB * Math.Cos((rAngle + 90) * Math.PI / 180))
                Ycrd1 = Ycrd1 - rAB * Math.Sin((rAngle + 90) * Math.PI / 180)
            Case 0 To 90
                Xcrd1 = Xcrd1 + Math.Abs(rAB * Math.Cos((rAngle - 90) * Math.PI / 180))
                Ycrd1 = Ycrd1 - Math.Abs(rAB * Math.Sin((rAngle - 90) * Math.PI / 180))
            Case Else
                Xcrd1 = Xcrd1 - Math.Abs(rAB * Math.Cos((rAngle + 90) * Math.PI / 180))
                Ycrd1 = Ycrd1 - rAB * Math.Sin((rAngle + 90) * Math.PI / 180)
        End Select
        ' Rotating about (0,0) makes the returned point the rotated text's top-left corner.
        Lb.RenderTransformOrigin = New Point(0, 0) : Lb.RenderTransform = New RotateTransform(rAngle)
        ' The label is shown only when line numbers are switched on and the reach is at least five
        ' times MinLineLength.
        If MenuLineNumbers.IsChecked And ReachLengths(Xx) >= 5 * MinLineLength Then
            Lb.Visibility = Visibility.Visible
        Else
            Lb.Visibility = Visibility.Hidden
        End If
        Bx.X = Xcrd1 : Bx.Y = Ycrd1
        LabelPos = Bx
    End Function
    ''' <summary>
    ''' If the LnId point lies close to the reach, rotates Line Xx's ID TextBlock to lie along the
    ''' line. Otherwise adds a LineLdr path from near the reach midpoint to near the label.
    ''' </summary>
    Public Sub DrawLineIDLeader(ByVal Xx As Integer, ByVal size As Size, ByVal Lb As TextBlock)
        'Xx = Line Number
        'Lb = Label/TextBlock for which the leader will be drawn
        Dim Xcrd1 As Single, Ycrd1 As Single, X3 As Single, Y3 As Single
        Dim rAngle As Single, rToMin As Single = 1000000, rPartLen As Single = 0.1
        ' Samples the reach at fractions 0.1, 0.2 and onward up to 1, measured from the
        ' ReachEndXs/Ycrd end. rToMin keeps the smallest pixel distance to the LnId point, and
        ' rAngle briefly holds each distance. DragDeltaX/Y are shared fields overwritten here.
        Do
            'From center of line to center of LineID
            Xcrd1 = ReachEndXs(Xx) - (ReachEndXs(Xx) - ReachStartXs(Xx)) * rPartLen
            Xcrd1 = XCanvas(Xcrd1)
            Ycrd1 = Ycrd(Xx) - (Ycrd(Xx) - YcrdD(Xx)) * rPartLen
            Ycrd1 = YCanvas(Ycrd1)
            X3 = XCanvas(LnId(Xx).X)
            Y3 = YCanvas(LnId(Xx).Y)
            DragDeltaX = Math.Abs(X3 - Xcrd1)
            DragDeltaY = Math.Abs(Y3 - Ycrd1)
            rAngle = DragDeltaX ^ 2 + DragDeltaY ^ 2
            rAngle = Math.Sqrt(rAngle)
            If rAngle < rToMin Then rToMin = rAngle
            rPartLen = rPartLen + 0.1
        Loop Until rPartLen > 1
        ' Within two text heights the label counts as sitting on the line and only its rotation is
        ' set, with the bearing folded as in LabelPos; here an exact 90 becomes -90.
        If rToMin <= size.Height * 2 Then
            Select Case Bearing(Xx)
                Case Is <= -90
                    rAngle = Bearing(Xx) + 180
                Case Is >= 90
                    rAngle = Bearing(Xx) - 180
                Case Else
                    rAngle = Bearing(Xx)
            End Select
            Lb.RenderTransformOrigin = New Point(0, 0) : Lb.RenderTransform = New RotateTransform(rAngle)
        Else
            Dim A As Single, B As Single, C As Single = 0
            Dim X4 As Single, Y4 As Single
            Dim TxtWd As Double = size.Width, TxtHt As Double = size.Height
            'Line leader needs to be bewteen min distance between line and LineID Label
            'From center of line to center of LineID
            Xcrd1 = ReachEndXs(Xx) - (ReachEndXs(Xx) - ReachStartXs(Xx)) * 0.5
            Xcrd1 = XCanvas(Xcrd1)
            Ycrd1 = Ycrd(Xx) - (Ycrd(Xx) - YcrdD(Xx)) * 0.5
            Ycrd1 = YCanvas(Ycrd1)
            ' wd and ht are pixel clearances around the pipe: 2 plus half the scaled span (with
            ' the LType 3 addition), at least 10 each.
            Dim wd As Double, ht As Double    'half width and height of inlet label in units
            If LType(Xx) = 3 Then
                wd = 2 + 0.5 * (PSpan(Xx) + 2 * (InSx(Xx) * PRise(Xx))) * Me.Canvas1.Width / (xMax - xMin)
                ht = 2 + 0.5 * (PSpan(Xx) + 2 * (InSx(Xx) * PRise(Xx))) * Me.Canvas1.Height / (yMax - yMin)
            Else
                wd = 2 + 0.5 * PSpan(Xx) * BaseNodeCount(Xx) * Me.Canvas1.Width / (xMax - xMin)
                ht = 2 + 0.5 * PSpan(Xx) * BaseNodeCount(Xx) * Me.Canvas1.Height / (yMax - yMin)
            End If
            If wd < 10 Then wd = 10
            If ht < 10 Then ht = 10
            Dim pth As New Path
            ' sData is a shared field, so it is reset before this path is built.
            sData = ""
            If ShowSurface Then
                pth.Stroke = Brushes.LightGray
            Else
                pth.Stroke = Brushes.Black
            End If
            pth.Fill = pth.Stroke
            pth.StrokeThickness = 0.75
            pth.Name = "LineLdr" & Format(Xx, "000")
            EndX = Xcrd1 : EndY = Ycrd1
            ' The leader starts at the label's left edge, half a text height down. If the whole
            ' label is left of the midpoint it starts at the right edge instead. If the label
            ' straddles the midpoint it starts at the centre.
            CurrentX = XCanvas(LnId(Xx).X) : CurrentY = YCanvas(LnId(Xx).Y) + TxtHt / 2
            If CurrentX + TxtWd < EndX Then
                CurrentX = CurrentX + TxtWd
            ElseIf CurrentX >= EndX Then

            Else
                CurrentX = CurrentX + TxtWd / 2
            End If
            ' C is the pixel length from that point to the midpoint; nothing is drawn for 40 px or
            ' less.
            C = (CurrentX - EndX) ^ 2 + (CurrentY - EndY) ^ 2
            C = C ^ (1 / 2)
            If C > 40 Then
                ' A is the fraction of C to travel from the label so that X3,Y3 stops the pipe
                ' clearance short of the midpoint. E.g. C 100 with wd = ht = 10 gives clearance
                ' 14.14 and A 0.859. The 0.5 floor keeps the two ends from crossing.
                A = (ht ^ 2 + wd ^ 2) ^ (1 / 2)
                A = 1 - A / C
                If A < 0.5 Then A = 0.5
                B = CurrentX - EndX
                X3 = CurrentX - B * A
                B = CurrentY - EndY
                Y3 = CurrentY - B * A

                ' The label end X4,Y4 is pulled away from the label by the diagonal of half the
                ' text height, e.g. 11.31 px for height 16.
                A = ((TxtHt / 2) ^ 2 + (TxtHt / 2) ^ 2) ^ (1 / 2)
                A = 1 - A / C
                If A < 0.5 Then A = 0.5
                B = EndX - CurrentX
                X4 = EndX - B * A
                B = EndY - CurrentY
                Y4 = EndY - B * A

                ' Invariant culture makes the path markup use a dot as decimal separator whatever
                ' the user's locale.
                sData = sData & " M " & Convert.ToString(X4, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y4, CultureInfo.InvariantCulture)
                sData = sData & " L " & Convert.ToString(X3, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture)
                'add arrowhead
                If C > 75 Then

                    ' The arrowhead call is made only for leaders longer than 75 px.
                    DrawLineArrow(X3, X4, Y3, Y4)
                End If
                ' The path is parsed and added only when C exceeds 40, so short leaders leave no
                ' LineLdr path on the canvas.
                pth.Data = Geometry.Parse(sData)
                Canvas1.Children.Add(pth)
            End If
        End If
    End Sub

#End Region
End Class
