' Exports plan geometry from the shared DXFPlan array to a text DXF file, drives the export and
' report menus, sets slider ranges for the unit system, and prepares report images. Reports follow
' one pattern: a Report flag is set, and for image views ReportImage is filled first. ReportViewer
' is then shown modally and the flag is cleared once it closes. Plan and model crops rely on
' GetPrintPlanRect or GetPrintPlanRectPl leaving canvas bounds in the shared X1, Y1, X2, Y2.
' Adding bridge or culvert sections only arms the form through ImAddingSections and SecType.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' True only while SetSliders assigns slider ranges and values; cleared again at its end.
    ''' </summary>
    Dim ImLoading As Boolean
    ''' <summary>
    ''' Target file for SaveDXFPlan; opened in Output mode there, so an existing file is
    ''' overwritten.
    ''' </summary>
    Dim DXFPlanPath As String


    ''' <summary>
    ''' Writes a DXF holding only an ENTITIES section, as alternating group-code and value lines,
    ''' from DXFPlan(group, field, vertex).
    ''' </summary>
    Public Sub SaveDXFPlan()

        ' J is DXFPlan's first index, the group being written; the field list in the note matches
        ' the second index as used below.
        Dim J As Integer                      '0=Layer Name; 1=X1; 2=Y1; 3=Rad; 4=Ang1; 5=Ang2; 6=LType; 7=PenWid
        Dim L1 As Integer
        Dim L2 As Integer
        Dim ColNo As Integer
        ' Written under group code 8 for every entity, so all geometry lands on one layer.
        Dim EntName As String = "ChannelStudio"
        Dim FileNum As Integer

        ColNo = 0

        Try

            ' Legacy VB file I/O works through a numbered handle, not a stream object.
            FileNum = FreeFile()                               'Get unused file number

            FileOpen(FileNum, DXFPlanPath, OpenMode.Output)

            ' No HEADER or TABLES section is written; the file begins directly with ENTITIES.
            PrintLine(FileNum, "  0")
            PrintLine(FileNum, "SECTION")
            PrintLine(FileNum, "  2")
            PrintLine(FileNum, "ENTITIES")

            ' Picks the group range L2..L1. Results current and ShowChannelPl True gives 1..7;
            ' results current and ShowChannelPl False gives only 6..7; results not current gives
            ' 1..5 whatever ShowChannelPl is.
            L1 = 7
            If Not ResultsAreCurrent Then L1 = 5

            L2 = 1
            If ResultsAreCurrent And Not ShowChannelPl Then L2 = 6

            For J = L2 To L1
                ' ColNo is written as group code 62 on each entity, so groups sharing a case share
                ' a colour.
                Select Case J
                    Case 1
                        ColNo = 0
                    Case 2, 3
                        ColNo = 104
                    Case 4, 5
                        ColNo = 92
                    Case 6, 7
                        ColNo = 142
                End Select

                ' Starts at 2 because each LINE runs from vertex X-1 to X. Every group is scanned
                ' up to the same third-dimension bound.
                For X = 2 To UBound(DXFPlan, 3)
                    ' Field 3 of zero marks a straight segment. Any other value is taken as an arc
                    ' radius around vertex X, and vertex X-1 is then not used.
                    If DXFPlan(J, 3, X) = 0 Then
                        PrintLine(FileNum, "  0")
                        PrintLine(FileNum, "LINE")
                        PrintLine(FileNum, "  8")
                        PrintLine(FileNum, EntName)
                        PrintLine(FileNum, " 10")
                        PrintLine(FileNum, DXFPlan(J, 1, X - 1))
                        PrintLine(FileNum, " 20")
                        PrintLine(FileNum, DXFPlan(J, 2, X - 1))
                        PrintLine(FileNum, " 11")
                        PrintLine(FileNum, DXFPlan(J, 1, X))
                        PrintLine(FileNum, " 21")
                        PrintLine(FileNum, DXFPlan(J, 2, X))
                        ' Only LINE entities get the CONTINUOUS linetype code; ARC entities omit
                        ' group 6.
                        PrintLine(FileNum, "  6")
                        PrintLine(FileNum, "CONTINUOUS")
                        PrintLine(FileNum, " 62")
                        PrintLine(FileNum, ColNo.ToString)
                    Else
                        PrintLine(FileNum, "  0")
                        PrintLine(FileNum, "ARC")
                        PrintLine(FileNum, "  8")
                        PrintLine(FileNum, EntName)
                        PrintLine(FileNum, " 10")
                        PrintLine(FileNum, DXFPlan(J, 1, X))
                        PrintLine(FileNum, " 20")
                        PrintLine(FileNum, DXFPlan(J, 2, X))
                        PrintLine(FileNum, " 40")
                        PrintLine(FileNum, DXFPlan(J, 3, X))
                        PrintLine(FileNum, " 50")
                        PrintLine(FileNum, DXFPlan(J, 4, X))
                        PrintLine(FileNum, " 51")
                        PrintLine(FileNum, DXFPlan(J, 5, X))
                        PrintLine(FileNum, " 62")
                        PrintLine(FileNum, ColNo.ToString)
                    End If
                Next X
            Next J

            ' ENDSEC closes ENTITIES and EOF ends the file; both must follow the last entity.
            PrintLine(FileNum, "  0")
            PrintLine(FileNum, "ENDSEC")
            PrintLine(FileNum, "  0")
            PrintLine(FileNum, "EOF")

            ' The Finally block closes the file again, which also covers a failure partway through
            ' writing.
            FileClose(FileNum)

            MessageBox.Show("DXF Plan Export Complete", "Export Plan to DXF", MessageBoxButton.OK)

        Catch Ex As Exception
            ' Errors are shown, not rethrown, and a partly written file can remain on disk.
            MsgBox(Ex.Message)

        Finally
            FileClose(FileNum)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the button's own context menu on a left click. RAS GIS export is offered only with
    ''' current results, and XML plan export only with more than one section.
    ''' </summary>
    Private Sub ButDXFPlanOut_Click(sender As Object, e As RoutedEventArgs) Handles ButDXFPlanOut.Click

        ButDXFPlanOut.ContextMenu.IsEnabled = True
        ButDXFPlanOut.ContextMenu.IsOpen = True

        MenuRASGISOut.IsEnabled = ResultsAreCurrent

        If TotSec > 1 Then
            MenuXMLPlanOut.IsEnabled = True
        Else
            MenuXMLPlanOut.IsEnabled = False
        End If

    End Sub

    Private Sub MenuRASGISOut_Click(sender As Object, e As RoutedEventArgs) Handles MenuRASGISOut.Click
        RASGISOutDialog()
    End Sub

    Private Sub MenuDXFPlanOut_Click(sender As Object, e As RoutedEventArgs) Handles MenuDXFPlanOut.Click
        DXFPlanOutDialog()
    End Sub

    Private Sub MenuXMLPlanOut_Click(sender As Object, e As RoutedEventArgs) Handles MenuXMLPlanOut.Click

        ' With the channel plan shown, the vertex array is rebuilt under a wait cursor first.
        ' XMLChannelIsGood is tested only after that rebuild, and when it is False no dialog
        ' opens.
        If ShowChannelPl = True Then
            Cursor = Cursors.Wait
            Surfaces.LoadVertexArray()              'Get Vertex Array
            Cursor = Nothing
            If XMLChannelIsGood = False Then Exit Sub
        End If

        XMLPlanOutDialog()

    End Sub

    Private Sub MenuBMPPlanOut_Click(sender As Object, e As RoutedEventArgs) Handles MenuBMPPlanOut.Click
        ' The string passed tells SaveChart which view to save.
        SaveChart("Plan")
    End Sub

    Private Sub MenuBMPModelOut_Click(sender As Object, e As RoutedEventArgs) Handles MenuBMPModelOut.Click
        SaveChart("Model")
    End Sub

    ''' <summary>
    ''' Sets channel defaults and slider limits by unit system; the metric branch uses smaller
    ''' values and narrower ranges than the other one.
    ''' </summary>
    Public Sub SetSliders()

        Dim Metric As Boolean = True

        ImLoading = True

        ' Metric is a local True, so this is Select Case on GoMetric being True; any other value
        ' takes the Case Else branch.
        Select Case GoMetric
            Case Metric
                ChThickness = 2
                OverBThickness = 5
                SecCirRad = 5
                SecLen = 18
                SliderChWid.Minimum = 1
                SliderChWid.Maximum = 20
                SliderChWid.LargeChange = 1
                SliderChWid.SmallChange = 1
                SliderChWid.TickFrequency = 1
                SliderSecLen.Minimum = 4
                SliderSecLen.Maximum = 76
                SliderSecLen.LargeChange = 2
                SliderSecLen.SmallChange = 1
                SliderSecLen.TickFrequency = 2
                SliderSecNo.Minimum = 2
                SliderSecNo.Maximum = 20
                SliderSecNo.LargeChange = 1
                SliderSecNo.SmallChange = 1
                SliderSecNo.TickFrequency = 1
            Case Else
                OverBThickness = 15
                ChThickness = 5
                SecCirRad = 15
                SecLen = 60
                SliderChWid.Minimum = 0
                SliderChWid.Maximum = 50
                SliderChWid.LargeChange = 1
                SliderChWid.SmallChange = 1
                SliderChWid.TickFrequency = 1
                SliderSecLen.Minimum = 5
                SliderSecLen.Maximum = 200
                SliderSecLen.LargeChange = 5
                SliderSecLen.SmallChange = 5
                SliderSecLen.TickFrequency = 5
                SliderSecNo.Minimum = 2
                SliderSecNo.Maximum = 50
                SliderSecNo.LargeChange = 1
                SliderSecNo.SmallChange = 1
                SliderSecNo.TickFrequency = 1
        End Select

        ' Ranges are set before values because a Slider clamps its Value to Minimum..Maximum.
        ' Metric gives SecNo 5 in 2..20, ChWid 5 in 1..20 and SecLen 18 in 4..76, so nothing is
        ' clamped. ChThickness is set above but not pushed to any slider.
        SliderSecNo.Value = SecCirRad
        SliderChWid.Value = OverBThickness
        SliderSecLen.Value = SecLen

        ImLoading = False

    End Sub
    ''' <summary>
    ''' Chooses what to print from the selected tab. The Results tab counts only with current
    ''' results; otherwise the tests fall through, and the last branch reports stale results when no
    ''' earlier one matched.
    ''' </summary>
    Public Sub PrintReports()

        Dim ReportView As ReportViewer

        '************* Print Reports

        If TabResults.IsSelected And ResultsAreCurrent Then       'Print Results Report

            ' ReportNumber 0 to 3 picks the results report; any other value shows nothing. Each
            ' case sets its flag only for the time the modal viewer is open.
            Select Case ReportNumber
                Case 0
                    Report.Standard = True
                    Report.Bridge = False
                    Report.Culvert = False
                    ReportView = New ReportViewer()
                    ReportView.ShowDialog()
                    Report.Standard = False
                Case 1
                    Report.Standard = False
                    Report.Bridge = True
                    Report.Culvert = False
                    ReportView = New ReportViewer()
                    ReportView.ShowDialog()
                    Report.Bridge = False
                Case 2
                    Report.Standard = False
                    Report.Bridge = False
                    Report.Culvert = True
                    ReportView = New ReportViewer()
                    ReportView.ShowDialog()
                    Report.Culvert = False
                Case 3
                    Report.Standard = False
                    Report.Bridge = False
                    Report.Culvert = False
                    Report.Weir = True
                    ReportView = New ReportViewer()
                    ReportView.ShowDialog()
                    Report.Weir = False
            End Select

        ElseIf TabModel.IsSelected Then    'Print Model View to  Report

            ' Shift trims the rendered bitmap; it grows from 1 to 32 pixels when no surface, DXF,
            ' XML or map background is shown.
            Dim Shift As Integer = 1

            Try
                ' ActualWidth and ActualHeight are Doubles, rounded here to whole pixels.
                Dim CanvasWid As Integer = Canvas1.ActualWidth
                Dim CanvasHei As Integer = Canvas1.ActualHeight

                If SurfaceON = False And DXFBackOn = False And XMLBackOn = False And BackMapOn = False Then Shift = 32

                Dim RenBit As RenderTargetBitmap = New RenderTargetBitmap(CanvasWid - Shift, CanvasHei - Shift, 96, 96, PixelFormats.Pbgra32)
                RenBit.Render(Canvas1)

                ' Canvas Y grows downward, so Y1 maps to the lower edge and Y2 to the upper one.
                ' Height is Y1 - Y2, and the +/-100 pixel margins pad all four sides.
                GetPrintPlanRect()                     'Returns X1,Y1,X2,Y2

                'Expand Boundaries
                X1 = XCanvas(X1) - 100
                ' Only the left and top edges are clamped to zero here; overflow to the right or
                ' bottom is handled by the origin shifts further down.
                If X1 < 0 Then X1 = 0
                Y1 = YCanvas(Y1) + 100
                X2 = XCanvas(X2) + 100
                Y2 = YCanvas(Y2) - 100
                If Y2 < 0 Then Y2 = 0

                ' Say the canvas is 800 wide with Shift 1, so the bitmap is 799 wide. Mapped X1 =
                ' 150 and X2 = 400 become 50 and 500, a width of 450 that fits. If X2 mapped to
                ' 760 instead, the width of 810 would be cut to 799 and X1 reset to 0.
                Dim ClipWidth As Integer = X2 - X1
                If ClipWidth > CanvasWid - Shift Then

                    ClipWidth = CanvasWid - Shift
                    X1 = 0
                End If

                Dim ClipHeight As Integer = Y1 - Y2
                If ClipHeight > CanvasHei - Shift Then
                    ClipHeight = CanvasHei - Shift
                    Y2 = 0
                End If

                ' Moves the origin back so the rectangle fits inside the bitmap, since
                ' CroppedBitmap needs its source rectangle within the source image.
                If X1 > (CanvasWid - Shift) - ClipWidth Then X1 = (CanvasWid - Shift) - ClipWidth
                If Y2 > (CanvasHei - Shift) - ClipHeight Then Y2 = (CanvasHei - Shift) - ClipHeight

                ' Y2 is the upper edge, so it is the rectangle's Y origin.
                Dim ClipRect As New Int32Rect(X1, Y2, ClipWidth, ClipHeight)
                Dim CropImage As New CroppedBitmap(RenBit, ClipRect)

                ' The report image takes the crop's pixel size, not the canvas size.
                ReportImage.Height = ClipHeight
                ReportImage.Width = ClipWidth
                ReportImage.Source = CropImage

            Catch Ex As Exception
                ' A failed render or crop shows this message and returns before the viewer opens.
                Msg = "Whoops! Something went wrong. Zoom in or out and try again." & vbNewLine & vbNewLine _
                     & String.Format("Error: {0}", Ex.Message)
                MessageBox.Show(Msg, "Print Model View", MessageBoxButton.OK)
                Report.PlanView = False
                Exit Sub
            End Try

            Report.ModelView = True
            ReportView = New ReportViewer()
            ReportView.ShowDialog()
            Report.ModelView = False

        ElseIf TabXSections.IsSelected Then   'Print Channel Sections

            ' Copies the section tab's check boxes into the plot flags read while section pages
            ' are drawn.
            Report.Sections = True
            PlotSecEGL = CheckEGLCh.IsChecked.Value
            PlotSecCL = CheckCLSta.IsChecked.Value
            PlotScourSec = CheckScourSec.IsChecked.Value
            PlotOBFlowPath = CheckShowCentroids.IsChecked.Value

            ReportView = New ReportViewer()
            ReportView.ShowDialog()
            Report.Sections = False

        ElseIf TabProfile.IsSelected Then   'Print Profile View

            ' The profile is rendered at full canvas size with no crop or trim.
            Dim RenBit As RenderTargetBitmap = New RenderTargetBitmap(CanvasPr.ActualWidth, CanvasPr.ActualHeight, 96, 96, PixelFormats.Pbgra32)
            RenBit.Render(CanvasPr)

            ReportImage.Height = CanvasPr.ActualHeight
            ReportImage.Width = CanvasPr.ActualWidth
            ReportImage.Source = RenBit
            Report.ProfileView = True
            ReportView = New ReportViewer()
            ReportView.ShowDialog()
            Report.ProfileView = False

        ElseIf TabPlan.IsSelected Then    'Print Plan View

            Dim Shift As Integer = 1

            Try
                ' Same cropping as the model view, but here the width is always trimmed by 1 and
                ' the height by 32. Clamping uses >= rather than >.
                Dim RenBit As RenderTargetBitmap = New RenderTargetBitmap(CanvasPl.ActualWidth - Shift, CanvasPl.ActualHeight - 32, 96, 96, PixelFormats.Pbgra32)
                RenBit.Render(CanvasPl)

                GetPrintPlanRectPl()                     'Returns X1,Y1,X2,Y2

                'Expand Boundaries
                X1 = XCanvasPl(X1) - 100
                If X1 < 0 Then X1 = 0
                Y1 = YCanvasPl(Y1) + 100
                X2 = XCanvasPl(X2) + 100
                Y2 = YCanvasPl(Y2) - 100
                If Y2 < 0 Then Y2 = 0

                Dim ClipWidth As Integer = X2 - X1
                If ClipWidth >= CanvasPl.ActualWidth - Shift Then
                    ClipWidth = CanvasPl.ActualWidth - Shift
                    X1 = 0
                End If

                Dim ClipHeight As Integer = Y1 - Y2
                If ClipHeight >= CanvasPl.ActualHeight - 32 Then
                    ClipHeight = CanvasPl.ActualHeight - 32
                    Y2 = 0
                End If

                If X1 > (CanvasPl.ActualWidth - Shift) - ClipWidth Then X1 = (CanvasPl.ActualWidth - Shift) - ClipWidth
                If Y2 > (CanvasPl.ActualHeight - 32) - ClipHeight Then Y2 = (CanvasPl.ActualHeight - 32) - ClipHeight

                Dim ClipRect As New Int32Rect(X1, Y2, ClipWidth, ClipHeight)
                Dim CropImage As New CroppedBitmap(RenBit, ClipRect)

                ReportImage.Height = ClipHeight
                ReportImage.Width = ClipWidth
                ReportImage.Source = CropImage

            Catch
                ' Any exception is caught here with no detail shown, and the viewer is not opened.
                Msg = "Sorry! Could not render this report."
                MessageBox.Show(Msg, "Print Model View", MessageBoxButton.OK)
                Report.PlanView = False
                Exit Sub
            End Try

            Report.PlanView = True
            ReportView = New ReportViewer()
            ReportView.ShowDialog()
            Report.PlanView = False

        ElseIf Tab3D.IsSelected Then      '3D View

            ' The 3D view is captured whole, like the profile.
            Dim RenBit As RenderTargetBitmap = New RenderTargetBitmap(Canvas3D.ActualWidth, Canvas3D.ActualHeight, 96, 96, PixelFormats.Pbgra32)
            RenBit.Render(Canvas3D)

            ReportImage.Height = Canvas3D.ActualHeight
            ReportImage.Width = Canvas3D.ActualWidth
            ReportImage.Source = RenBit

            Report.View3D = True
            ReportView = New ReportViewer()
            ReportView.ShowDialog()
            Report.View3D = False

        ElseIf Not ResultsAreCurrent Then

            ' Reached only when no earlier branch matched, for example the Results tab with stale
            ' results.
            Msg = "Results are not current with inputs."
            MessageBox.Show(Msg, "Nothing to Print", MessageBoxButton.OK, MessageBoxImage.Asterisk)

        End If

    End Sub
    ''' <summary>
    ''' On the sections tab the menu lets the user pick all or selected sections. Elsewhere it is
    ''' closed and the report prints at once, provided at least one section and one reach exist.
    ''' </summary>
    Private Sub btnReport_Click(sender As Object, e As RoutedEventArgs) Handles btnReport.Click

        If TabXSections.IsSelected Then      'Choose type of report
            btnReport.ContextMenu.IsEnabled = True
            btnReport.ContextMenu.IsOpen = True
        Else
            btnReport.ContextMenu.IsEnabled = False
            btnReport.ContextMenu.IsOpen = False   'Create Report
            If TotSec > 0 And TotRch > 0 Then
                PrintReports()
            Else
                Msg = "Please add section data."
                MessageBox.Show(Msg, "Nothing to Print", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            End If
        End If

    End Sub

    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs) Handles btnHelp.Click
        GetHelp()
    End Sub

    Private Sub MenuPrintAll_Click(sender As Object, e As RoutedEventArgs) Handles MenuPrintAll.Click

        If TotSec > 0 And TotRch > 0 Then
            ' SecSelections holds section numbers in slots 1..TotSec; Array.Clear resets
            ' MaxSelections + 1 slots, so slot 0 stays 0.
            Array.Clear(SecSelections, 0, MaxSelections + 1)
            For X = 1 To TotSec                                    'Set all sections selected
                SecSelections(X) = X
            Next
            PrintReports()
            ' Keeps SecNo within 1..TotSec. SelectedIndex goes to -1 first so that setting it back
            ' raises a selection change even when the index is unchanged.
            If SecNo < 1 Or SecNo > TotSec Then SecNo = 1
            SecList.SelectedIndex = -1
            SecList.SelectedIndex = SecNo - 1
            Array.Clear(SecSelections, 0, MaxSelections + 1)      'Clear all selections 
        Else
            Msg = "Please add section data."
            MessageBox.Show(Msg, "Nothing to Print", MessageBoxButton.OK, MessageBoxImage.Asterisk)
        End If

    End Sub

    Private Sub MenuPrintSelSec_Click(sender As Object, e As RoutedEventArgs) Handles MenuPrintSelSec.Click

        If TotSec > 0 And TotRch > 0 Then
            ' An empty first slot means nothing was chosen, so only the section now displayed is
            ' printed.
            If SecSelections(1) = 0 Then SecSelections(1) = SecNo       'No sections selected, print section displayed
            PrintReports()
            ' Selections are cleared before the list is reset here, the reverse of MenuPrintAll;
            ' either way none survive the print.
            Array.Clear(SecSelections, 0, MaxSelections + 1)      'Clear all selections 
            If SecNo < 1 Or SecNo > TotSec Then SecNo = 1
            SecList.SelectedIndex = -1
            SecList.SelectedIndex = SecNo - 1
        Else
            Msg = "Please add section data."
            MessageBox.Show(Msg, "Nothing to Print", MessageBoxButton.OK, MessageBoxImage.Asterisk)
        End If

    End Sub

    ''' <summary>
    ''' Checks run in order: at least one reach, room for this section plus one more insertion, and
    ''' not the first section. With MaxSec = 100, TotSec 99 is refused.
    ''' </summary>
    Private Sub MenuAddBridge_Click(sender As Object, e As RoutedEventArgs) Handles MenuAddBridge.Click

        Dim path As System.Windows.Shapes.Path
        Dim CanName As String

        If TotRch <= 0 Then                                  'Check for reaches
            Msg = "No existing reaches. Please add."
            MessageBox.Show(Msg, "Add New Sections", MessageBoxButton.OK)
            Exit Sub
        End If

        If TotSec >= MaxSec - 1 Then                         '-1 for insertion below
            Msg = "The total number of sections cannot exceed " & Format(MaxSec, "0") & "."
            MessageBox.Show(Msg, "Add New Sections", MessageBoxButton.OK)
            Exit Sub
        End If

        If TotSec = 0 Then
            Msg = "Bridge Sections cannot be Section 1."
            MessageBox.Show(Msg, "Add New Bridge Section", MessageBoxButton.OK)
            Exit Sub
        End If

        ' Only arms the add; the section is placed later. Undo state is recorded before anything
        ' changes.
        ImAddingSections = True                             'A true switch here allows adds. Turned off when add is complete
        SecType = "Bridge"
        SetUndoRedo("Add Bridge Section", True)

        ' Reach paths on Canvas1, found by name prefix, get an arrow cursor and lose their tooltip
        ' while a section is being added.
        For Each path In Canvas1.Children.OfType(Of System.Windows.Shapes.Path)

            CanName = path.GetValue(FrameworkElement.NameProperty)
            If CanName.StartsWith("Reach") Then
                path.Cursor = Cursors.Arrow
                path.ToolTip = Nothing
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same guards and steps as MenuAddBridge_Click, but SecType is set to Culvert and the undo
    ''' entry is labelled for a culvert.
    ''' </summary>
    Private Sub MenuAddCulvert_Click(sender As Object, e As RoutedEventArgs) Handles MenuAddCulvert.Click

        Dim path As System.Windows.Shapes.Path
        Dim CanName As String

        If TotRch <= 0 Then                                  'Check for reaches
            Msg = "No existing reaches. Please add."
            MessageBox.Show(Msg, "Add New Sections", MessageBoxButton.OK)
            Exit Sub
        End If

        If TotSec >= MaxSec - 1 Then                         '-1 for insertion below
            Msg = "The total number of sections cannot exceed " & Format(MaxSec, "0") & "."
            MessageBox.Show(Msg, "Add New Sections", MessageBoxButton.OK)
            Exit Sub
        End If

        If TotSec = 0 Then
            Msg = "Culvert Sections cannot be Section 1."
            MessageBox.Show(Msg, "Add New Culvert Section", MessageBoxButton.OK)
            Exit Sub
        End If

        ImAddingSections = True                             'A true switch here allows adds. Turned off when add is complete
        SecType = "Culvert"
        SetUndoRedo("Add Culvert Section", True)

        For Each path In Canvas1.Children.OfType(Of System.Windows.Shapes.Path)

            CanName = path.GetValue(FrameworkElement.NameProperty)
            If CanName.StartsWith("Reach") Then
                path.Cursor = Cursors.Arrow
                path.ToolTip = Nothing
            End If
        Next

    End Sub

End Class
