' Exports the storm sewer plan as an ASCII DXF file and handles the click on the surface tab.
' SaveDXFPlan writes a single ENTITIES section in a fixed order: one line per pipe, then a
' junction symbol chosen by inlet type, then inlet ID and line number labels if their menu items
' are checked. Geometry comes from shared per-line arrays indexed 1 to LastLineNo. Label positions
' are found by measuring a WPF text element, passing its size to InletLabelPos, LabelPos or
' OutfallLabelPos, and converting the returned screen point to world coordinates with XWorld and
' YWorld. The tab handler fits Canvas3 to its scroll viewer, stores the new aspect ratio in
' CanvasSizeRatio3 and redraws the surface.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports StormwaterStudio.MainMod

Partial Public Class MainWindow
    Inherits Window
    Implements IComponentConnector

    ''' <summary>
    ''' Writes to DXFPlanPath, replacing any existing file. Each entity is a run of group-code/value
    ''' pairs, one per line: 0 starts an entity, 8 is its layer, 10/20 and 11/21 are the first and
    ''' second points, 40 is a radius or text height, 1 is text, 50 is rotation in degrees, 6 is the
    ''' linetype and 62 is the colour.
    ''' </summary>
    Public Sub SaveDXFPlan()
        ' Text height for every label, three units scaled by SiFeetFactor. It is also used to
        ' shift each label's insertion point down.
        Dim SHt As Single = 3 * SiFeetFactor
        Dim FN As Integer
        Dim X, Y, X1, Y1, X2, Y2, X3, Y3, X4, Y4 As Single
        Dim Angdeg As Single
        Try
            FN = FreeFile()
            ' OpenMode.Output truncates the file, so a failed export leaves a partial file on
            ' disk.
            FileOpen(FN, DXFPlanPath, OpenMode.Output)
            ' Opens the ENTITIES section. No other section is written, and it is closed by ENDSEC
            ' and EOF once all entities are out.
            PrintLine(FN, "  0")
            PrintLine(FN, "SECTION")
            PrintLine(FN, "  2")
            PrintLine(FN, "ENTITIES")
            ' Each pipe runs from (ReachStartXs, YcrdD) to (ReachEndXs, Ycrd). Its end point is
            ' also where the junction symbol and the line number label geometry are anchored
            ' below.
            For CursorX = 1 To LastLineNo
                PrintLine(FN, "  0")
                PrintLine(FN, "LINE")
                PrintLine(FN, "  8")
                PrintLine(FN, "STORM LINES")
                PrintLine(FN, " 10")
                PrintLine(FN, ReachStartXs(CursorX))
                PrintLine(FN, " 20")
                PrintLine(FN, YcrdD(CursorX))
                PrintLine(FN, " 11")
                PrintLine(FN, ReachEndXs(CursorX))
                PrintLine(FN, " 21")
                PrintLine(FN, Ycrd(CursorX))
                PrintLine(FN, "  6")
                PrintLine(FN, "CONTINUOUS")
                PrintLine(FN, " 62")
                PrintLine(FN, "7")
            Next
            ' Junction symbols are drawn at each line's end point. Inlet types 0 to 6 share one
            ' symbol, type 7 gets a three-segment outline, and any other type gets no symbol.
            For CursorX = 1 To LastLineNo
                Select Case Inltype(CursorX)
                    Case 0 To 6
                        ' DStrType "Cir" gives a circle whose diameter is DStrLen. Any other value
                        ' gives a filled DStrLen by DStrWid rectangle turned to the line's
                        ' bearing.
                        If DStrType = "Cir" Then
                            PrintLine(FN, "  0")
                            PrintLine(FN, "CIRCLE")
                            PrintLine(FN, "  8")
                            PrintLine(FN, "STORM JUNCTION")
                            PrintLine(FN, " 10")
                            PrintLine(FN, ReachEndXs(CursorX))
                            PrintLine(FN, " 20")
                            PrintLine(FN, Ycrd(CursorX))
                            PrintLine(FN, " 40")
                            PrintLine(FN, DStrLen * 0.5)
                            PrintLine(FN, " 62")
                            PrintLine(FN, "7")
                        Else
                            ' Directions use the vector (cos b, -sin b), so the sine term is
                            ' negated throughout. This step moves back half a length from the end
                            ' point along the bearing, so the rectangle ends up centred on the end
                            ' point.
                            X = ReachEndXs(CursorX) - DStrLen * 0.5 * Math.Cos(Bearing(CursorX) * Math.PI / 180)
                            Y = Ycrd(CursorX) + DStrLen * 0.5 * Math.Sin(Bearing(CursorX) * Math.PI / 180)
                            ' Steps to the first corner by going half a width sideways at bearing
                            ' minus 90. For example, with bearing 0, DStrLen 4, DStrWid 2 and end
                            ' point (100,50), X,Y becomes (98,51).
                            Angdeg = Bearing(CursorX) - 90
                            X1 = DStrWid * 0.5 * Math.Cos(Angdeg * Math.PI / 180)
                            Y1 = DStrWid * 0.5 * Math.Sin(Angdeg * Math.PI / 180) * -1
                            X += X1
                            Y += Y1
                            Angdeg = Bearing(CursorX)
                            X1 = DStrLen * Math.Cos(Angdeg * Math.PI / 180)
                            Y1 = DStrLen * Math.Sin(Angdeg * Math.PI / 180) * -1
                            X2 = X + X1
                            Y2 = Y + Y1
                            ' The next corner is a full width across at bearing plus 90. In the
                            ' example, X2,Y2 is (102,51), so X3,Y3 becomes (102,49).
                            Angdeg = Bearing(CursorX) + 90
                            X1 = DStrWid * Math.Cos(Angdeg * Math.PI / 180)
                            Y1 = DStrWid * Math.Sin(Angdeg * Math.PI / 180) * -1
                            X3 = X2 + X1
                            Y3 = Y2 + Y1
                            ' The last leg goes back a full length at bearing minus 180. In the
                            ' example, X4,Y4 is (98,49), which closes the 4 by 2 rectangle around
                            ' (100,50).
                            Angdeg = Bearing(CursorX) - 180
                            X1 = DStrLen * Math.Cos(Angdeg * Math.PI / 180)
                            Y1 = DStrLen * Math.Sin(Angdeg * Math.PI / 180) * -1
                            X4 = X3 + X1
                            Y4 = Y3 + Y1
                            PrintLine(FN, "  0")
                            PrintLine(FN, "SOLID")
                            PrintLine(FN, "  8")
                            PrintLine(FN, "STORM JUNCTION")
                            PrintLine(FN, " 10")
                            PrintLine(FN, X)
                            PrintLine(FN, " 20")
                            PrintLine(FN, Y)
                            PrintLine(FN, " 11")
                            PrintLine(FN, X2)
                            PrintLine(FN, " 21")
                            PrintLine(FN, Y2)
                            ' SOLID fills its points in 1-2-4-3 order, so the corners are written
                            ' as X, X2, X4, X3. Writing them in walk order would fill a bow-tie
                            ' instead of a rectangle.
                            PrintLine(FN, " 12")
                            PrintLine(FN, X4)
                            PrintLine(FN, " 22")
                            PrintLine(FN, Y4)
                            PrintLine(FN, " 13")
                            PrintLine(FN, X3)
                            PrintLine(FN, " 23")
                            PrintLine(FN, Y3)
                            PrintLine(FN, " 62")
                            PrintLine(FN, "7")
                        End If
                    ' Type 7 draws three open line segments rather than a filled shape. The two
                    ' side points sit half a width either side of the end point, and each arm
                    ' extends half a length at 45 degrees from the bearing.
                    Case 7
                        Angdeg = Bearing(CursorX) - 90
                        X1 = DStrWid * 0.5 * Math.Cos(Angdeg * Math.PI / 180)
                        Y1 = DStrWid * 0.5 * Math.Sin(Angdeg * Math.PI / 180) * -1
                        X3 = ReachEndXs(CursorX) + X1
                        Y3 = Ycrd(CursorX) + Y1
                        ' With bearing 0, DStrWid 2, DStrLen 4 and end point (100,50), X3 is
                        ' (100,51) and X4 is about (101.41,52.41). X2 is (100,49) and X is about
                        ' (101.41,47.59), giving a bracket that flares forward.
                        Angdeg = Bearing(CursorX) - 45
                        X1 = DStrLen * 0.5 * Math.Cos(Angdeg * Math.PI / 180)
                        Y1 = DStrLen * 0.5 * Math.Sin(Angdeg * Math.PI / 180) * -1
                        X4 = X3 + X1
                        Y4 = Y3 + Y1
                        Angdeg = Bearing(CursorX) + 90
                        X1 = DStrWid * 0.5 * Math.Cos(Angdeg * Math.PI / 180)
                        Y1 = DStrWid * 0.5 * Math.Sin(Angdeg * Math.PI / 180) * -1
                        X2 = ReachEndXs(CursorX) + X1
                        Y2 = Ycrd(CursorX) + Y1
                        Angdeg = Bearing(CursorX) + 45
                        X1 = DStrLen * 0.5 * Math.Cos(Angdeg * Math.PI / 180)
                        Y1 = DStrLen * 0.5 * Math.Sin(Angdeg * Math.PI / 180) * -1
                        X = X2 + X1
                        Y = Y2 + Y1
                        ' The three segments run X to X2, X2 to X3 and X3 to X4. The end point
                        ' itself is never drawn.
                        PrintLine(FN, "  0")
                        PrintLine(FN, "LINE")
                        PrintLine(FN, "  8")
                        PrintLine(FN, "STORM JUNCTION")
                        PrintLine(FN, " 10")
                        PrintLine(FN, X)
                        PrintLine(FN, " 20")
                        PrintLine(FN, Y)
                        PrintLine(FN, " 11")
                        PrintLine(FN, X2)
                        PrintLine(FN, " 21")
                        PrintLine(FN, Y2)
                        PrintLine(FN, "  6")
                        PrintLine(FN, "CONTINUOUS")
                        PrintLine(FN, " 62")
                        PrintLine(FN, "7")
                        PrintLine(FN, "  0")
                        PrintLine(FN, "LINE")
                        PrintLine(FN, "  8")
                        PrintLine(FN, "STORM JUNCTION")
                        PrintLine(FN, " 10")
                        PrintLine(FN, X2)
                        PrintLine(FN, " 20")
                        PrintLine(FN, Y2)
                        PrintLine(FN, " 11")
                        PrintLine(FN, X3)
                        PrintLine(FN, " 21")
                        PrintLine(FN, Y3)
                        PrintLine(FN, "  6")
                        PrintLine(FN, "CONTINUOUS")
                        PrintLine(FN, " 62")
                        PrintLine(FN, "7")
                        PrintLine(FN, "  0")
                        PrintLine(FN, "LINE")
                        PrintLine(FN, "  8")
                        PrintLine(FN, "STORM JUNCTION")
                        PrintLine(FN, " 10")
                        PrintLine(FN, X3)
                        PrintLine(FN, " 20")
                        PrintLine(FN, Y3)
                        PrintLine(FN, " 11")
                        PrintLine(FN, X4)
                        PrintLine(FN, " 21")
                        PrintLine(FN, Y4)
                        PrintLine(FN, "  6")
                        PrintLine(FN, "CONTINUOUS")
                        PrintLine(FN, " 62")
                        PrintLine(FN, "7")
                End Select
            Next
            ' This local Bearing hides the per-line Bearing array inside this block. Inlet ID text
            ' is always written with rotation 0.
            If MenuInletIDs.IsChecked = True Then
                Dim LabelSize As Size
                Dim LabelText As String
                Dim LableTextBlock As TextBlock
                Dim Bearing As Single
                For CursorX = 1 To LastLineNo
                    LabelText = InLid(CursorX)
                    LableTextBlock = New TextBlock
                    LableTextBlock.Text = LabelText
                    LableTextBlock.FontFamily = New FontFamily("Arial")
                    LableTextBlock.FontSize = DefaultFontSize
                    ' Measuring with unlimited space makes DesiredSize the natural size of the
                    ' text. The position helper uses that size to place the label.
                    LableTextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = LableTextBlock.DesiredSize
                    ' The screen position is converted to world units. Subtracting SHt moves the
                    ' insertion point down one text height, since DXF TEXT is anchored at its
                    ' baseline-left point.
                    X = XWorld(InletLabelPos(CursorX, LabelSize, LableTextBlock).X)
                    Y = YWorld(InletLabelPos(CursorX, LabelSize, LableTextBlock).Y) - SHt
                    Bearing = 0
                    PrintLine(FN, "  0")
                    PrintLine(FN, "TEXT")
                    PrintLine(FN, "  8")
                    PrintLine(FN, "STORM JUNCT IDS")
                    PrintLine(FN, " 10")
                    PrintLine(FN, X)
                    PrintLine(FN, " 20")
                    PrintLine(FN, Y)
                    PrintLine(FN, " 40")
                    PrintLine(FN, SHt)
                    PrintLine(FN, "  1")
                    PrintLine(FN, InLid(CursorX))
                    PrintLine(FN, " 50")
                    PrintLine(FN, Bearing)
                Next
            End If
            If MenuLineNumbers.IsChecked = True Then
                Dim LabelSize As Size
                Dim LabelText As String
                Dim LableTextBlock As Label
                Dim OutfallTextBlock As TextBlock
                Dim Bearing As Single
                ' Line numbers are measured with a Label rather than a TextBlock, so the size
                ' passed to LabelPos includes the Label's own layout.
                For CursorX = 1 To LastLineNo
                    LabelText = CursorX.ToString
                    LableTextBlock = New Label
                    LableTextBlock.Content = LabelText
                    LableTextBlock.FontFamily = New FontFamily("Arial")
                    LableTextBlock.FontSize = DefaultFontSize
                    LableTextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                    LabelSize = LableTextBlock.DesiredSize
                    X = XWorld(LabelPos(CursorX, LabelSize, LableTextBlock).X)
                    Y = YWorld(LabelPos(CursorX, LabelSize, LableTextBlock).Y) - SHt
                    Dim DY, DX As Double
                    DY = Ycrd(CursorX) - YcrdD(CursorX)
                    DX = ReachEndXs(CursorX) - ReachStartXs(CursorX)
                    ' A vertical pipe has DX = 0, so it is given 90 degrees directly instead of
                    ' dividing by zero.
                    If DX = 0 Then
                        Bearing = 90
                    Else
                        ' Atan returns radians in the range -90 to 90 degrees, so numbers are
                        ' never upside down. For example, DY 10 and DX 10 gives 0.785 rad, and
                        ' multiplying by 57.29578 gives 45 degrees.
                        Bearing = Math.Atan(DY / DX)
                        Bearing = Bearing * 57.29578
                    End If
                    PrintLine(FN, "  0")
                    PrintLine(FN, "TEXT")
                    PrintLine(FN, "  8")
                    PrintLine(FN, "STORM LINE Nos")
                    PrintLine(FN, " 10")
                    PrintLine(FN, X)
                    PrintLine(FN, " 20")
                    PrintLine(FN, Y)
                    PrintLine(FN, " 40")
                    PrintLine(FN, SHt)
                    PrintLine(FN, "  1")
                    PrintLine(FN, CursorX.ToString)
                    PrintLine(FN, " 50")
                    PrintLine(FN, Bearing)
                    ' A line with no downstream line and no QOutLineNo is treated as an outfall
                    ' and gets an extra "Outfall" label on the same layer.
                    If DnsLn(CursorX) = 0 And QOutLineNo(CursorX) = 0 Then
                        OutfallTextBlock = New TextBlock
                        OutfallTextBlock.Text = "Outfall"
                        OutfallTextBlock.FontFamily = New FontFamily("Arial")
                        OutfallTextBlock.FontSize = DefaultFontSize
                        OutfallTextBlock.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                        LabelSize = OutfallTextBlock.DesiredSize
                        X = XWorld(OutfallLabelPos(CursorX, LabelSize, OutfallTextBlock).X)
                        Y = YWorld(OutfallLabelPos(CursorX, LabelSize, OutfallTextBlock).Y) - SHt
                        PrintLine(FN, "  0")
                        PrintLine(FN, "TEXT")
                        PrintLine(FN, "  8")
                        PrintLine(FN, "STORM LINE Nos")
                        PrintLine(FN, " 10")
                        PrintLine(FN, X)
                        PrintLine(FN, " 20")
                        PrintLine(FN, Y)
                        PrintLine(FN, " 40")
                        PrintLine(FN, SHt)
                        PrintLine(FN, "  1")
                        PrintLine(FN, "Outfall")
                        ' The rotation value written here is 0, so the outfall label stays
                        ' horizontal whatever the pipe's bearing.
                        PrintLine(FN, " 50")
                        PrintLine(FN, "  0")
                    End If
                Next
            End If
            ' ENDSEC closes the ENTITIES section and EOF ends the file.
            PrintLine(FN, "  0")
            PrintLine(FN, "ENDSEC")
            PrintLine(FN, "  0")
            PrintLine(FN, "EOF")
            FileClose(FN)
            MessageBox.Show("DXF Pipe Export Complete", "Export Pipes to DXF", MessageBoxButton.OK, MessageBoxImage.Asterisk)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Releases the file number even when an exception stops the export partway through.
            FileClose(FN)
        End Try
    End Sub

    ''' <summary>
    ''' Switching to the surface tab is ignored while IsEditingSurface is True, so an edit in
    ''' progress keeps its view.
    ''' </summary>
    Private Sub SurfaceTab_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles SurfaceTab.MouseUp
        If IsEditingSurface = True Then
            Exit Sub
        End If
        SetInputTabs(0)
        SetButLinesPrevNext()
        HidePlanGroups()
        XText.Visibility = Visibility.Visible
        YText.Visibility = Visibility.Visible
        ' Canvas3 is sized to the visible area of ScrollViewer3. UpdateLayout runs before
        ' ActualWidth and ActualHeight are read, so the ratio uses the new size and not the
        ' previous one.
        Canvas3.Height = ScrollViewer3.ActualHeight
        Canvas3.Width = ScrollViewer3.ActualWidth
        Canvas3.UpdateLayout()
        ' The ratio is a Double division. A zero ActualHeight therefore gives Infinity or NaN
        ' rather than an exception, before DrawSurface runs.
        CanvasSizeRatio3 = Canvas3.ActualWidth / Canvas3.ActualHeight
        DrawSurface()
    End Sub
End Class
