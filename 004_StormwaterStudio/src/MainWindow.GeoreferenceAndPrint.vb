' Extends MainWindow with handlers that georeference the background map from two control points
' and draw their markers and the crosshair cursor. They also reverse the Line input direction,
' print Line and profile reports, export and import custom report headers, renumber Lines after a
' move, and switch the analysis mode between AASHTO, HEC-22 and SuppressJL. Most members work on
' shared window fields (control-point arrays, map extents, DnsLn, LineNo, ReportNum,
' CustomColName) rather than parameters, and finish by calling redraw or grid-refresh routines.
' Export writes an identifying line and then the stored header string, which is the two-line
' layout that import checks for.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Automation.Peers
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileSystem
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Globalization

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Builds the map's world extents from two matched points: MousePt holds where each point was
    ''' clicked and ControlPt holds its entered world coordinates. Any zero coordinate counts as not
    ''' entered, so a world coordinate of exactly zero is refused too. On refusal ControlPtIndex
    ''' goes back to 0 so point entry starts over.
    ''' </summary>
    Private Sub GeoreferenceMap()
        For ConnectingScanIndex = 1 To 2
            If (MousePtX(ConnectingScanIndex) = 0 Or ControlPtX(ConnectingScanIndex) = 0 Or MousePtY(ConnectingScanIndex) = 0 Or ControlPtY(ConnectingScanIndex) = 0) Then
                Msg = "Invalid control point(s). Georeferencing cannot be completed."
                MessageBox.Show(Msg, "Georeference Background Map", MessageBoxButton.OK)
                ControlPtIndex = 0
                Exit Sub
            End If
        Next

        Dim ImageWidthPX As Double = 0.0
        Dim ImageHeightPX As Double = 0.0
        Dim xFact As Double = 0.0
        Dim yFact As Double = 0.0
        ' The click positions are overwritten in place with their XCanvas/YCanvas results, which
        ' the formulas below treat as canvas positions measured against Canvas1.Width and Height.
        MousePtX(1) = XCanvas(MousePtX(1))
        MousePtX(2) = XCanvas(MousePtX(2))
        MousePtY(1) = YCanvas(MousePtY(1))
        MousePtY(2) = YCanvas(MousePtY(2))

        ' Two points sharing a canvas column or row would leave a zero divisor for the scale
        ' factors, so that case is refused like a missing point.
        ImageWidthPX = System.Math.Abs(MousePtX(2) - MousePtX(1))
        ImageHeightPX = System.Math.Abs(MousePtY(2) - MousePtY(1))
        If ImageWidthPX = 0 Or ImageHeightPX = 0 Then
            Msg = "Invalid control point(s). Georeferencing cannot be completed."
            MessageBox.Show(Msg, "Georeference Background Map", MessageBoxButton.OK)
            ControlPtIndex = 0
            Exit Sub
        End If
        Dim RealWorldWidth As Double = System.Math.Abs(ControlPtX(2) - ControlPtX(1))
        Dim RealWorldHeight As Double = System.Math.Abs(ControlPtY(2) - ControlPtY(1))

        ' World units per canvas unit along each axis. Example: world X 1000 and 1500 clicked at
        ' canvas X 100 and 600 give xFact = 500 / 500 = 1.
        xFact = RealWorldWidth / ImageWidthPX
        yFact = RealWorldHeight / ImageHeightPX

        'world coordinates of the sides of the screen
        xMin = ControlPtX(1) - xFact * MousePtX(1)
        xMax = xMin + xFact * Me.Canvas1.Width
        ' Each edge is extrapolated from one control point: xMin and yMin from point 1, xMax and
        ' yMax from point 2, so point 1 is taken as the lower-left one. Canvas Y grows downward,
        ' so yMin uses point 1's distance to the bottom edge and yMax uses point 2's distance to
        ' the top. With the example above and an 800-wide canvas, xMin = 1000 - 1 * 100 = 900 and
        ' xMax = 1500 + 1 * (800 - 600) = 1700.
        xMax = ControlPtX(2) + xFact * (Me.Canvas1.Width - MousePtX(2))
        yMin = ControlPtY(1) - yFact * (Me.Canvas1.Height - MousePtY(1))
        yMax = ControlPtY(2) + yFact * MousePtY(2)

        MapxMax = xMax
        MapxMin = xMin
        MapyMax = yMax
        MapyMin = yMin

        ' The plan is redrawn only after the extents are set, so it appears in the new frame.
        DrawingExtents()
        RefreshPlan()
        Msg = "Thank you!" & vbCr & vbCr & "Georeferencing is complete."
        MessageBox.Show(Msg, "Georeference Background Map", MessageBoxButton.OK)

    End Sub

    ''' <summary>
    ''' Shows both marker pairs once both points are entered (ControlPtIndex 2), only point 1 while
    ''' the first point is being entered, and otherwise hides all four markers and clears their
    ''' tooltips. Each marker is an outer and an inner shape, centred on the point by offsetting
    ''' half its size. The markers are added to Canvas1 without first being removed, so they must
    ''' not already be in it, because WPF throws when an element that already has a parent is added
    ''' again.
    ''' </summary>
    Private Sub DrawControlPts()

        If ControlPtX(1) <> 0 And ControlPtY(1) <> 0 And ControlPtX(2) <> 0 And ControlPtY(2) <> 0 And ControlPtIndex = 2 Then
            CurrentX = XCanvas(ControlPtX(1))
            CurrentY = YCanvas(ControlPtY(1))
            Canvas.SetLeft(CntrlPtOut1, CurrentX - (CntrlPtOut1.Width * 0.5))
            Canvas.SetTop(CntrlPtOut1, CurrentY - (CntrlPtOut1.Height * 0.5))
            Canvas.SetLeft(CntrlPtIn1, CurrentX - (CntrlPtIn1.Width * 0.5))
            Canvas.SetTop(CntrlPtIn1, CurrentY - (CntrlPtIn1.Height * 0.5))
            CntrlPtOut1.ToolTip = "Georeference Control Point 1"
            CntrlPtIn1.ToolTip = "Georeference Control Point 1"
            CntrlPtOut1.Visibility = Visibility.Visible
            CntrlPtIn1.Visibility = Visibility.Visible
            Canvas1.Children.Add(CntrlPtOut1)
            Canvas1.Children.Add(CntrlPtIn1)

            EndX = XCanvas(ControlPtX(2))
            EndY = YCanvas(ControlPtY(2))
            Canvas.SetLeft(CntrlPtOut2, EndX - (CntrlPtOut2.Width * 0.5))
            Canvas.SetTop(CntrlPtOut2, EndY - (CntrlPtOut2.Height * 0.5))
            Canvas.SetLeft(CntrlPtIn2, EndX - (CntrlPtIn2.Width * 0.5))
            Canvas.SetTop(CntrlPtIn2, EndY - (CntrlPtIn2.Height * 0.5))
            CntrlPtOut2.ToolTip = "Georeference Control Point 2"
            CntrlPtIn2.ToolTip = "Georeference Control Point 2"
            CntrlPtOut2.Visibility = Visibility.Visible
            CntrlPtIn2.Visibility = Visibility.Visible
            Canvas1.Children.Add(CntrlPtOut2)
            Canvas1.Children.Add(CntrlPtIn2)
        ElseIf (ControlPtIndex = 1 And ControlPtX(1) <> 0 And ControlPtY(1) <> 0) Then
            ' While only point 1 exists, the marker position comes from the clicked position
            ' MousePt(1) passed through XCanvas/YCanvas.
            CurrentX = XCanvas(MousePtX(1))
            CurrentY = YCanvas(MousePtY(1))
            Canvas.SetLeft(CntrlPtOut1, CurrentX - (CntrlPtOut1.Width * 0.5))
            Canvas.SetTop(CntrlPtOut1, CurrentY - (CntrlPtOut1.Height * 0.5))
            Canvas.SetLeft(CntrlPtIn1, CurrentX - (CntrlPtIn1.Width * 0.5))
            Canvas.SetTop(CntrlPtIn1, CurrentY - (CntrlPtIn1.Height * 0.5))
            CntrlPtOut1.ToolTip = "Georeference Control Point 1"
            CntrlPtIn1.ToolTip = "Georeference Control Point 1"
            CntrlPtOut1.Visibility = Visibility.Visible
            CntrlPtIn1.Visibility = Visibility.Visible
            Canvas1.Children.Add(CntrlPtOut1)
            Canvas1.Children.Add(CntrlPtIn1)
        Else
            CntrlPtOut1.ToolTip = Nothing
            CntrlPtIn1.ToolTip = Nothing
            CntrlPtOut2.ToolTip = Nothing
            CntrlPtIn2.ToolTip = Nothing
            CntrlPtOut1.Visibility = Visibility.Hidden
            CntrlPtIn1.Visibility = Visibility.Hidden
            CntrlPtOut2.Visibility = Visibility.Hidden
            CntrlPtIn2.Visibility = Visibility.Hidden
        End If

    End Sub

    ''' <summary>
    ''' Toggles the direction in which Line data is entered. Besides setting the flag, it turns
    ''' OrderImage 180 degrees about its centre and swaps which grid rows hold the downstream and
    ''' upstream values (Ie rows 13 and 15, Ge rows 19 and 20). The grid is then rebuilt and
    ''' refilled so the swapped rows take effect.
    ''' </summary>
    Private Sub ButReversePipes_Click(sender As Object, e As RoutedEventArgs) Handles ButReversePipes.Click
        If ReverseInputs = False Then
            ReverseInputs = True
            ButReversePipes.ToolTip = "Reverse Line data inputs to work Upstream (default)" & vbCr &
                                      "Currently working towards downstream"

            OrderImage.RenderTransformOrigin = New System.Windows.Point(0.5, 0.5)
            OrderImage.RenderTransform = New RotateTransform(180)

            IeDnRow = 15
            IeUpRow = 13
            GeDnRow = 20
            GeUpRow = 19
        Else
            ReverseInputs = False
            ButReversePipes.ToolTip = "Reverse Line data inputs to work downstream" & vbCr &
                                      "Currently working towards upstream (Default)"

            OrderImage.RenderTransformOrigin = New System.Windows.Point(0.5, 0.5)
            OrderImage.RenderTransform = New RotateTransform(0)

            IeDnRow = 13
            IeUpRow = 15
            GeDnRow = 19
            GeUpRow = 20
        End If
        SetupPipesInputGrid()
        UpdateLinesInputGrid()
    End Sub

    ''' <summary>
    ''' Marks every Line for printing by putting each Line number in the matching slot of
    ''' LineSelections. For example, with LastLineNo 3 the slots hold 0, 1, 2, 3, then zeros. After
    ''' printing the array is cleared again, so later selection printing starts from zeros.
    ''' </summary>
    Private Sub MenuPrintAllLines_Click(sender As Object, e As RoutedEventArgs) Handles MenuPrintAllLines.Click
        If LastLineNo > 0 Then
            Array.Clear(LineSelections, 0, MaxSelections + 1)
            For CursorX = 1 To LastLineNo
                LineSelections(CursorX) = CursorX
            Next
            Report.Lines = True
            Report.ProfileView = False
            PrintReports()
            Array.Clear(LineSelections, 0, MaxSelections + 1)
        Else
            Msg = "Please add Lines to your project."
            MessageBox.Show(Msg, "Nothing to Print",
                            MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub

    Private Sub MenuPrintSelLines_Click(sender As Object, e As RoutedEventArgs) Handles MenuPrintSelLines.Click
        ' A selection is judged non-empty from slot 1 alone, since selections fill from slot 1.
        If LastLineNo > 0 And SelSet(1) > 0 Then
            ' All MaxSelections slots are copied, trailing zeros included, so LineSelections
            ' matches SelSet exactly.
            For CursorX = 1 To MaxSelections
                '0=none.  >0 the selected item number in SelSet
                LineSelections(CursorX) = SelSet(CursorX)
            Next
            Report.Lines = True
            Report.ProfileView = False
            PrintReports()
            Array.Clear(LineSelections, 0, MaxSelections + 1)
        Else
            Msg = "No Selected Lines to Print."
            MessageBox.Show(Msg, "Nothing to Print",
                            MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub

    ''' <summary>
    ''' Profile printing touches no LineSelections; only the report flags change.
    ''' </summary>
    Private Sub MenuPrintProf_Click(sender As Object, e As RoutedEventArgs) Handles MenuPrintProf.Click
        Report.Lines = False
        Report.ProfileView = True
        PrintReports()
    End Sub

    ''' <summary>
    ''' A left click opens the button's context menu directly, while WPF on its own opens a context
    ''' menu only on right click.
    ''' </summary>
    Private Sub BtnShareReport_Click(sender As Object, e As RoutedEventArgs) Handles BtnShareReport.Click
        Me.BtnShareReport.ContextMenu.IsEnabled = True
        Me.BtnShareReport.ContextMenu.IsOpen = True
    End Sub

    ''' <summary>
    ''' Saves the active custom report's stored header string to a .rpt file. The first line holds
    ''' the identifying text plus AppVersion, and the second holds the settings string for report 1
    ''' or 2. The title shown in the message sits one slot past the last column and falls back to
    ''' "Custom" plus the report number.
    ''' </summary>
    Private Sub MenuExportReport_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportReport.Click
        Dim objDialog As New Microsoft.Win32.SaveFileDialog
        Dim ReportTitle As String = CustomColName(ReportNum, CustomCols + 1, 0)
        If ReportTitle = vbNullString Then ReportTitle = "Custom" & ReportNum.ToString

        objDialog.DefaultExt = ".rpt"
        objDialog.Filter = "Stormwater Studio Report (.rpt)|*.rpt"

        Dim result = objDialog.ShowDialog()
        If result = True Then
            Try
                ' Passing False overwrites an existing file instead of appending to it.
                Using objStream = My.Computer.FileSystem.OpenTextFileWriter(objDialog.FileName, False)
                    objStream.WriteLine("Stormwater Studio Custom Report File " & AppVersion)
                    ' A ReportNum other than 1 or 2 writes only the identifying line.
                    Select Case ReportNum
                        Case 1
                            objStream.WriteLine(My.Settings.SettingCustomReport1)
                        Case 2
                            objStream.WriteLine(My.Settings.SettingCustomReport2)
                    End Select
                    objStream.Close()
                End Using
                Msg = "Custom Report " & ReportTitle & " saved."
                MessageBox.Show(Msg, "Export Custom Report " & ReportNum.ToString)
            Catch ex As Exception
                ' Write errors are only shown to the user; nothing written so far is undone.
                MsgBox(ex.Message)
            Finally

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Loads a custom report header from a .rpt file into report ReportNum. The header line has the
    ''' form count|name1|...|nameN|title, so '2|A|B|Flows' gives 2 columns named A and B and the
    ''' title Flows. The file is closed before parsing, and the stored columns are replaced only
    ''' after the count and name checks pass.
    ''' </summary>
    Private Sub MenuImportReport_Click(sender As Object, e As RoutedEventArgs) Handles MenuImportReport.Click

        Dim objDialog As New Microsoft.Win32.OpenFileDialog
        Dim ReportTitle As String = ""
        Dim HeadFileNum As Integer
        Dim HeaderString As String = ""

        objDialog.DefaultExt = ".rpt"
        objDialog.Filter = "Stormwater Studio Report (.rpt)|*.rpt"

        Dim result = objDialog.ShowDialog()
        If result = True Then
            Try

                HeadFileNum = FreeFile()
                FileOpen(HeadFileNum, objDialog.FileName, OpenMode.Input)

                'make sure we are a valid report file.
                ReportTitle = LineInput(HeadFileNum)
                ' Only the first line's text is checked; the second line is taken as the header
                ' with no further check at this point.
                If ReportTitle.Contains("Stormwater Studio Custom Report") Then
                    HeaderString = LineInput(HeadFileNum)  'get header string
                Else
                    Msg = "This is not a valid report file for Stormwater Studio"
                    MessageBox.Show(Msg, "Cannot Import", MessageBoxButton.OK, MessageBoxImage.Error)
                    FileClose(HeadFileNum)
                    Exit Sub
                End If
                FileClose(HeadFileNum)
                Dim split1() As String = HeaderString.Split("|"c)
                ' Val yields 0 for a missing or non-numeric count, so such a header is rejected as
                ' having no columns.
                If Val(split1(0)) = 0 Then
                    Msg = "This report has no columns"
                    MessageBox.Show(Msg, "Nothing to Import", MessageBoxButton.OK, MessageBoxImage.Error)
                    FileClose(HeadFileNum)
                    Exit Sub
                End If
                Dim NewCols As Integer = Val(split1(0))
                If NewCols > MaxCustomCols Then NewCols = MaxCustomCols
                ' The header needs the count, NewCols names and the title. For example,
                ' '2|A|B|Flows' has 4 entries, which meets 2 + 2.
                If split1.Length < NewCols + 2 Then
                    Msg = "This report header lists fewer column names than its column count"
                    MessageBox.Show(Msg, "Cannot Import", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
                ' CustomHeadings keeps the header exactly as read, even when the count was
                ' clamped, and this unclamped string is what goes into settings.
                CustomHeadings = HeaderString
                CustomCols = Val(split1(0))
                ' A larger count is clamped. split1 was checked above to hold CustomCols + 2
                ' entries.
                If CustomCols > MaxCustomCols Then CustomCols = MaxCustomCols

                'CustomCols = number of columns
                Dim TitleText As String
                ' Every name slot of this report and its three extra fields are cleared first, so
                ' no name from a longer earlier report survives past the new count.
                For CursorX = 0 To MaxCustomCols
                    For ColumnIndex = 0 To 3
                        CustomColName(ReportNum, CursorX, ColumnIndex) = ""
                    Next
                Next

                'header strings are fully loaded in CustomColName
                For CursorX = 1 To CustomCols + 1
                    ' Slot CustomCols + 1 receives the title, which is where the export handler
                    ' and the button captions below read it from.
                    CustomColName(ReportNum, CursorX, 0) = split1(CursorX)
                Next

                'now get the values we need for each column
                For CursorX = 1 To CustomCols
                    'get internal and display name info from the report title
                    TitleText = CustomColName(ReportNum, CursorX, 0)
                    ' Each column's other fields are filled from its title text; the title slot
                    ' after the last column is not passed.
                    GetCustomReportItems(ReportNum, CursorX, TitleText)
                Next

                'save in settings
                Select Case ReportNum
                    ' Only reports 1 and 2 get their count, button caption and saved setting
                    ' updated, and only when the count is positive.
                    Case 1
                        CustomCols1 = CustomCols
                        If CustomCols1 > 0 Then
                            ReportTitle = CustomColName(1, CustomCols + 1, 0)
                            If ReportTitle = "" Then ReportTitle = "Custom1"
                            BtnResultsCustom.Content = "   " & ReportTitle & "   "
                            My.Settings.SettingCustomReport1 = CustomHeadings
                        End If

                    Case 2
                        CustomCols2 = CustomCols
                        If CustomCols2 > 0 Then
                            ReportTitle = CustomColName(2, CustomCols + 1, 0)
                            If ReportTitle = "" Then ReportTitle = "Custom2"
                            BtnResultsCustom2.Content = "   " & ReportTitle & "   "
                            My.Settings.SettingCustomReport2 = CustomHeadings
                        End If
                End Select

                ' The custom results grid is rebuilt from the new columns before the success
                ' message.
                SetupResultsGridCustom()
                Msg = "Custom Report " & ReportTitle & " imported successfully."
                MessageBox.Show(Msg, "Import Custom Report " & ReportNum.ToString,
                                MessageBoxButton.OK, MessageBoxImage.None)

            Catch ex As Exception
                ' On failure the file is closed again, which covers exceptions thrown while it was
                ' still open.
                MsgBox(ex.Message)
                FileClose(HeadFileNum)
            Finally
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Renumbers a moved Line and the Lines found draining into it, then attaches it below the Line
    ''' NewDnsln. The range ends at XA, one before the first Line at or after ExistLineNo that has
    ''' no downstream Line and a number above NewDnsln, or at LastLineNo if there is none. The end
    ''' coordinates of NewDnsln are truncated and saved first, so that Line can be found again by
    ''' position once renumbering may have changed its number.
    ''' </summary>
    Private Sub MoveLines(ExistLineNo As Integer, NewDnsln As Integer)
        Dim NXai As Single = Fix(ReachEndXs(NewDnsln))
        Dim NYai As Single = Fix(Ycrd(NewDnsln))
        Dim XA As Integer = LastLineNo
        Dim Counter As Integer = 0
        Dim Seq(LastLineNo) As Boolean
        Dim Z As Integer = ExistLineNo
        Dim found As Boolean

        For CursorX = ExistLineNo To LastLineNo
            If DnsLn(CursorX) = 0 And CursorX > NewDnsln Then
                XA = CursorX - 1
                Exit For
            End If
        Next

        ColumnIndex = ExistLineNo
        ' Steps from ExistLineNo into the first unvisited Line in (Z, XA] whose DnsLn is the
        ' current Line, marking it in Seq and counting it. When no such Line exists, the current
        ' index drops by one and the scan restarts just past it. The walk ends when the index
        ' falls below ExistLineNo or to 0, or when the scan start reaches XA.
        Do

            For CursorX = Z + 1 To XA
                If DnsLn(CursorX) = ColumnIndex And Not Seq(CursorX) Then
                    Counter += 1
                    Seq(CursorX) = True
                    found = True
                    Exit For
                End If
            Next

            If found Then
                Z = CursorX
                ColumnIndex = CursorX
                found = False
            Else
                ColumnIndex -= 1
                Z = ColumnIndex
                If ColumnIndex < ExistLineNo Or ColumnIndex <= 0 Then Exit Do
            End If

            If Z >= XA Then Exit Do

        Loop

        ' The destination number is XA minus the visited count. For example, XA 6 with two Lines
        ' visited runs RenumberMe(ExistLineNo, 4) and leaves LineNo at 4.
        RenumberMe(ExistLineNo, XA - Counter)

        ButRedo.IsEnabled = False
        ButUndo.IsEnabled = True

        ButUndo.ToolTip = "Undo Move Line(s)"
        ButRedo.ToolTip = "Redo Move Line(s)"

        ' The tooltips are recorded at urIndex alongside this undo step.
        undoToolTip(urIndex) = ButUndo.ToolTip
        redoToolTip(urIndex) = ButRedo.ToolTip

        LineNo = XA - Counter

        ' Only the whole-number parts of the coordinates are compared, and the first matching Line
        ' wins. If none matches, DnsLn(LineNo) keeps whatever RenumberMe left there.
        For CursorX = 1 To LastLineNo
            If Fix(ReachEndXs(CursorX)) = NXai And Fix(Ycrd(CursorX)) = NYai Then
                DnsLn(LineNo) = CursorX 'we are now downstream of the line that we downstreamed
                Exit For
            End If
        Next
        ' The bearing is recomputed for the moved Line alone, since only its downstream link
        ' changed here.
        ComputeBearingAngle(LineNo, LineNo)
    End Sub

    ''' <summary>
    ''' Runs the same walk as MoveLines with the range running up to LastLineNo, renumbers
    ''' ExistLineNo to LastLineNo minus the visited count and leaves LineNo at that number. Unlike
    ''' MoveLines, it changes no DnsLn link and records no undo step.
    ''' </summary>
    Private Sub RenumberOutfallFlow(ExistLineNo As Integer)
        Dim XA As Integer = LastLineNo
        Dim Counter As Integer = 0
        Dim Seq(LastLineNo) As Boolean
        Dim Z As Integer = ExistLineNo
        Dim found As Boolean

        ColumnIndex = ExistLineNo
        Do
            For CursorX = Z + 1 To XA
                If DnsLn(CursorX) = ColumnIndex And Not Seq(CursorX) Then
                    Counter += 1
                    Seq(CursorX) = True
                    found = True
                    Exit For
                End If
            Next

            If found Then
                Z = CursorX
                ColumnIndex = CursorX
                found = False
            Else
                ColumnIndex -= 1
                Z = ColumnIndex
                If ColumnIndex < ExistLineNo Or ColumnIndex <= 0 Then Exit Do
            End If

            If Z >= XA Then Exit Do
        Loop
        RenumberMe(ExistLineNo, XA - Counter)
        LineNo = XA - Counter

    End Sub

    ''' <summary>
    ''' Replaces the crosshair cursor on Canvas1 at P. The previous cursor is recognised by the Name
    ''' "A", which each new cursor also gets, so at most one exists at a time. The cross spans the
    ''' whole canvas when ChkBigCursor is checked; otherwise its arms reach R = 0.05 * width * 0.5,
    ''' which is 20 on an 800-wide canvas. Each arm stops Buffer (5) short of P, leaving a gap
    ''' framed by a 10 by 10 square.
    ''' </summary>
    Public Sub DrawBigCursor(P As Point)
        Dim Buffer As Integer = 5
        Dim myPath As Path
        Dim CurName As String
        Dim YTop, YBottom, XLeft, XRight As Single
        Dim R As Single

        ' first remove the existing cursor if there is one
        For Each myPath In Me.Canvas1.Children.OfType(Of Windows.Shapes.Path).ToList
            CurName = myPath.GetValue(NameProperty)
            If CurName = "A" Then
                Me.Canvas1.Children.Remove(myPath)
                Exit For
            End If
        Next
        ' Within Buffer of any edge the old cursor stays removed and no new one is drawn, so the
        ' cursor disappears there.
        If P.X <= Buffer Or P.X >= Canvas1.Width - Buffer Or
            P.Y <= Buffer Or P.Y >= Canvas1.Height - Buffer Then Exit Sub
        R = 0.05 * Canvas1.Width * 0.5

        ' IsChecked is a nullable Boolean, and an unset state counts as unchecked here.
        If Me.ChkBigCursor.IsChecked Then
            YTop = 0
            YBottom = Canvas1.Height
            XLeft = 0
            XRight = Me.Canvas1.Width
        Else
            YTop = P.Y - R
            YBottom = P.Y + R
            XLeft = P.X - R
            XRight = P.X + R
        End If

        myPath = New Path
        myPath.Stroke = Brushes.Black
        myPath.StrokeThickness = 1
        myPath.Name = "A"
        ' Hit testing is off so clicks reach the shapes under the cursor rather than the cursor
        ' path.
        myPath.IsHitTestVisible = False
        myPath.SnapsToDevicePixels = True
        myPath.UseLayoutRounding = True

        'outline the vertical lines
        CurrentX = P.X
        CurrentY = YTop
        EndX = CurrentX
        EndY = P.Y - Buffer
        ' Coordinates are written with the invariant culture because path markup separates x and y
        ' with commas, so a decimal comma would make the data unparseable.
        sData = " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

        CurrentY = YBottom
        EndY = P.Y + Buffer
        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

        'outline the horizontal lines
        CurrentY = P.Y
        CurrentX = XLeft
        EndX = P.X - Buffer
        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

        CurrentX = P.X + Buffer
        EndX = XRight
        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

        ' The last figure traces the square around P, from its top-left corner to top-right,
        ' bottom-right, bottom-left and back to top-left.
        CurrentX = P.X - Buffer
        CurrentY = P.Y - Buffer
        EndX = P.X + Buffer
        sData = sData & " M " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture) & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

        EndY = P.Y + Buffer
        sData = sData & " L " & Convert.ToString(EndX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture)

        sData = sData & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(EndY, CultureInfo.InvariantCulture) & " L " & Convert.ToString(CurrentX, CultureInfo.InvariantCulture) & "," & Convert.ToString(CurrentY, CultureInfo.InvariantCulture)

        myPath.Data = Geometry.Parse(sData)

        Canvas1.Children.Add(myPath)

    End Sub

    ''' <summary>
    ''' The three radio handlers set these flag pairs: AASHTO (UseAASHTO True, SuppressJL False),
    ''' HEC-22 (both False) and SuppressJL (SuppressJL True, UseAASHTO False). Each marks results
    ''' stale, and the AASHTO HGL button and its separator show only in AASHTO mode. Grids refresh
    ''' at once only while the results tab is showing, starting again from report 0. Only this
    ''' handler returns early when its mode is already on, leaving results untouched.
    ''' </summary>
    Private Sub RadAASHTO_Click(sender As Object, e As RoutedEventArgs) Handles RadAASHTO.Click
        If UseAASHTO = True Then Exit Sub 'already set
        ResultsAreCurrent = False
        UseAASHTO = True
        Me.SepAASHTO.Visibility = Visibility.Visible
        Me.BtnResultsHGLAASHTO.Visibility = Visibility.Visible
        SuppressJL = False

        If ResultsTab.IsSelected = True Then
            'update grid
            ReportNumber = 0
            UpdateResultsGrids()
        End If
    End Sub

    ''' <summary>
    ''' This handler has no early return, so clicking it again still marks results stale and
    ''' refreshes a showing grid.
    ''' </summary>
    Private Sub Hec22Radio_Click(sender As Object, e As RoutedEventArgs) Handles Hec22Radio.Click
        ResultsAreCurrent = False
        UseAASHTO = False

        Me.SepAASHTO.Visibility = Visibility.Collapsed
        Me.BtnResultsHGLAASHTO.Visibility = Visibility.Collapsed
        SuppressJL = False

        If ResultsTab.IsSelected = True Then
            'update grid
            ReportNumber = 0
            UpdateResultsGrids()
        End If

    End Sub

    Private Sub RadSuppressJL_Click(sender As Object, e As RoutedEventArgs) Handles RadSuppressJL.Click
        ResultsAreCurrent = False
        SuppressJL = True
        UseAASHTO = False
        Me.SepAASHTO.Visibility = Visibility.Collapsed
        Me.BtnResultsHGLAASHTO.Visibility = Visibility.Collapsed

        'update grid
        If ResultsTab.IsSelected = True Then
            ReportNumber = 0
            UpdateResultsGrids()
        End If
    End Sub

    ''' <summary>
    ''' Stores the headwall weir choice for the current Line only when it differs from
    ''' WeirOvertop(LineNo), so closing the list without a change causes no redraw. The stored value
    ''' is the list's SelectedIndex, so the item order defines the stored codes. Afterwards the
    ''' input grid and whichever tab is showing are refreshed, and GridEditing stays True only while
    ''' the plan redraws.
    ''' </summary>
    Private Sub HeadwallWeirComboBox_DropDownClosed(sender As Object, e As EventArgs) Handles HeadwallWeirComboBox.DropDownClosed

        If HeadwallWeirComboBox.SelectedIndex <> WeirOvertop(LineNo) Then
            ResultsAreCurrent = False
            WeirOvertop(LineNo) = HeadwallWeirComboBox.SelectedIndex
            UpdateLinesInputGrid()

            If PlanTab.IsSelected = True Then
                GridEditing = True
                RefreshPlan()
                GridEditing = False
            ElseIf SurfaceTab.IsSelected = True Then
                IsEditingSurface = False
                DrawSurface()
            ElseIf ProfileTab.IsSelected = True Then
                IsEditingProfile = False
                YTicks = 0
                DrawProfile()
            ElseIf ResultsTab.IsSelected = True Then
                UpdateResultsGrids()
            End If
        End If

    End Sub

End Class
