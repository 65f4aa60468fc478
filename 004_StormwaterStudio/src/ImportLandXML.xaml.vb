' A dialog that lets the user choose which geometry groups of a LandXML file to bring in as a
' background, then reads their line and curve coordinates into shared arrays. On load, PreLandXML
' opens the file at the shared LandXMLFilePath, finds the LandXML element and rejects a unit
' system that differs from GoMetric. It then enables and ticks a checkbox for each Alignments,
' Parcels or PlanFeatures group it finds. Import reloads the file, repeats those checks, and for
' the ticked groups fills XMLL with line endpoints and XMLC with curve data while widening the
' XMLMin/XMLMax bounds. Cancel and the failure paths clear LandXMLFilename and LandXMLFilePath,
' while a completed import leaves them set, with XMLBackOn true once a ticked group has been read.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Resources
Imports System.Windows.Shapes
Imports System.Xml
Imports System.IO
Partial Public Class ImportLandXML
    Inherits Window
    ''' <summary>
    ''' Preview and import both call Load on this document, and each load replaces its contents.
    ''' </summary>
    Private xmlDoc As New XmlDocument
    Dim anyNode As XmlNode
    ''' <summary>
    ''' Element cursors for the nesting levels: EL1 holds the LandXML element, EL2 each group under
    ''' it, EL3 each item in a group, EL4 an item's children, EL5 a Line or Curve and EL6 its point
    ''' children. Each method reassigns them before use.
    ''' </summary>
    Dim EL1 As XmlElement
    Dim EL2 As XmlElement
    Dim EL3 As XmlElement
    Dim EL4 As XmlElement
    Dim EL5 As XmlElement
    Dim EL6 As XmlElement
    Dim EL7 As XmlElement

    Private AlignName, ParcelName As String
    Public Sub New()

        InitializeComponent()
        ' With the resolver cleared, Load does not fetch external DTDs or entities that the file
        ' references.
        xmlDoc.XmlResolver = Nothing
        Dim screenHeight As Double = SystemParameters.WorkArea.Height
        Dim screenWidth As Double = SystemParameters.WorkArea.Width
        Width = 460
        Height = 260
        ' The window is centred horizontally and placed two fifths of the way down the work area.
        ' For example, a 1920×1040 work area gives Left 730 and Top 312. The clamps below keep the
        ' window on screen when the work area is smaller than 460×260.
        Left = (screenWidth - Width) * (1 / 2)
        Top = (screenHeight - Height) * (2 / 5)
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5

        ' The title reads the shared LandXMLFilename when the dialog is constructed.
        Title = "Import LandXML Background - " + LandXMLFilename
    End Sub
    Private Sub ImportLandXML_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' The preview runs once the controls exist, so the checkboxes and ButImport can be set
        ' from the file's contents.
        PreLandXML()

    End Sub
    ''' <summary>
    ''' Previews the file without reading any geometry. The checkboxes start disabled and unticked
    ''' so that only groups present in the file become selectable, and foundone records whether any
    ''' group was seen.
    ''' </summary>
    Private Sub PreLandXML()
        Dim foundone As Boolean = False
        AlignCheck.IsEnabled = False
        AlignCheck.IsChecked = False
        ParcelCheck.IsEnabled = False
        ParcelCheck.IsChecked = False
        PlanFeatureCheck.IsEnabled = False
        PlanFeatureCheck.IsChecked = False

        Try
            ' Any load or parse error jumps to the Catch, which clears the path as the other
            ' failure exits do.
            xmlDoc.Load(LandXMLFilePath)

            EL1 = Nothing
            ' LandXML is looked for first among the document's top-level nodes, where it is
            ' normally the root element itself.
            For Each anyNode In xmlDoc.ChildNodes
                If anyNode.Name = "LandXML" Then
                    EL1 = anyNode
                    Exit For
                End If
            Next

            If EL1 Is Nothing Then
                ' Fallback for a root that wraps LandXML one level down: each child of the root is
                ' asked for a direct LandXML child, and the first match is kept.
                For Each anyNode In xmlDoc.DocumentElement.ChildNodes
                    If EL1 Is Nothing Then EL1 = anyNode.SelectSingleNode("LandXML")
                Next
            End If

            If EL1 Is Nothing Then
                Msg = "LandXML element not found."
                MessageBox.Show(Msg, "Land XML Background Import", MessageBoxButton.OK, MessageBoxImage.Error)
                LandXMLFilename = ""
                LandXMLFilePath = ""
                Exit Sub
            End If

            ' Only element children are visited, so comments and whitespace nodes are skipped.
            ' Project is matched and then ignored.
            For Each EL2 In EL1.ChildNodes.OfType(Of XmlElement)()
                Select Case EL2.Name
                    Case "Project"
                    Case "Units"
                        For Each EL3 In EL2.ChildNodes.OfType(Of XmlElement)()
                            Select Case EL3.Name
                                Case "Imperial"
                                    ' A unit system different from the current GoMetric setting
                                    ' aborts the preview and clears the path, so the file cannot
                                    ' be brought in with the wrong units.
                                    If GoMetric = True Then
                                        Msg = "LandXML units are English."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        LandXMLFilename = ""
                                        LandXMLFilePath = ""
                                        Exit Sub
                                    End If
                                Case "Metric"
                                    If GoMetric = False Then
                                        Msg = "LandXML units are Metric."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        LandXMLFilename = ""
                                        LandXMLFilePath = ""
                                        Exit Sub
                                    End If
                            End Select
                        Next
                    Case "Alignments"
                        AlignCheck.IsEnabled = True
                        AlignCheck.IsChecked = True
                        foundone = True
                    Case "Parcels"
                        ParcelCheck.IsEnabled = True
                        ParcelCheck.IsChecked = True
                        foundone = True
                    Case "PlanFeatures"
                        PlanFeatureCheck.IsEnabled = True
                        PlanFeatureCheck.IsChecked = True
                        foundone = True
                End Select
            Next
            ' With no importable group, Import is disabled and the path is cleared, leaving only
            ' Cancel or Help.
            If foundone = False Then
                ButImport.IsEnabled = False
                LandXMLFilename = ""
                LandXMLFilePath = ""
            Else
                ButImport.IsEnabled = True
            End If
        Catch ex As Exception
            Msg = "XML file could not be opened successfully"
            MessageBox.Show(Msg, "LandXML Background Import")
            LandXMLFilename = ""
            LandXMLFilePath = ""
        End Try
    End Sub
    ''' <summary>
    ''' Clears both shared names before closing, the same state the failure paths leave behind.
    ''' </summary>
    Private Sub ButCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButCancel.Click
        LandXMLFilename = ""
        LandXMLFilePath = ""
        Close()
    End Sub
    ''' <summary>
    ''' Reads geometry only from the ticked groups. The arrays are reset to index 0 and grow by one
    ''' entry for each Line or Curve, so entries 1..lines and 1..curves hold data and index 0 stays
    ''' empty.
    ''' </summary>
    Private Sub ButImport_Click(sender As Object, e As RoutedEventArgs) Handles ButImport.Click
        ' With nothing ticked, the path is cleared and the dialog closes as on Cancel.
        If ParcelCheck.IsChecked = False And AlignCheck.IsChecked = False And PlanFeatureCheck.IsChecked = False Then
            LandXMLFilename = ""
            LandXMLFilePath = ""
            Close()
        Else
            Dim c As String
            Dim x1, y1, x2, y2 As Double
            Dim cntx, cnty As Double
            Dim lines, curves, angct As Integer
            Dim clk As String

            lines = 0
            curves = 0
            ' In XMLL, row 1 is a line's start point and row 2 its end point. In XMLC, rows 1 to 7
            ' are start X, start Y, end X, end Y, radius, sweep in degrees and a clockwise flag.
            ReDim XMLL(2, 0)
            ReDim XMLC(7, 0)
            ' The bounds start at opposite extremes so the first point read replaces them. With no
            ' lines or curves, they stay at these values.
            XMLMaxX = -10000000
            XMLMaxY = -10000000
            XMLMinX = 10000000
            XMLMinY = 10000000

            ' only bring in data if appropriate unit type
            Try
                ' The preview's state is not reused: the file is loaded again, and the element
                ' search and unit check are repeated.
                xmlDoc.Load(LandXMLFilePath)

                EL1 = Nothing
                For Each anyNode In xmlDoc.ChildNodes
                    If anyNode.Name = "LandXML" Then
                        EL1 = anyNode
                        Exit For
                    End If
                Next

                If EL1 Is Nothing Then
                    For Each anyNode In xmlDoc.DocumentElement.ChildNodes
                        If EL1 Is Nothing Then EL1 = anyNode.SelectSingleNode("LandXML")
                    Next
                End If

                If EL1 Is Nothing Then
                    Msg = "LandXML element not found."
                    MessageBox.Show(Msg, "Land XML Import", MessageBoxButton.OK, MessageBoxImage.Error)
                    LandXMLFilename = ""
                    LandXMLFilePath = ""
                    Exit Sub
                End If

                For Each EL2 In EL1.ChildNodes.OfType(Of XmlElement)()
                    Select Case EL2.Name
                        Case "Project"
                        Case "Units"
                            For Each EL3 In EL2.ChildNodes.OfType(Of XmlElement)()
                                Select Case EL3.Name
                                    Case "Imperial"
                                        ' A unit mismatch here returns without closing the window.
                                        If GoMetric = True Then
                                            Msg = "LandXML units are English."
                                            MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                            LandXMLFilename = ""
                                            LandXMLFilePath = ""
                                            Exit Sub
                                        End If
                                    Case "Metric"
                                        If GoMetric = False Then
                                            Msg = "LandXML units are Metric."
                                            MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                            LandXMLFilename = ""
                                            LandXMLFilePath = ""
                                            Exit Sub
                                        End If
                                End Select
                            Next
                        Case "Alignments", "Parcels", "PlanFeatures"
                            ' A group is read only if its checkbox is ticked; unticked groups that
                            ' exist in the file are skipped.
                            If (EL2.Name = "Alignments" And AlignCheck.IsChecked = True) _
                                Or (EL2.Name = "Parcels" And ParcelCheck.IsChecked = True) _
                                Or (EL2.Name = "PlanFeatures" And PlanFeatureCheck.IsChecked = True) Then
                                XMLBackOn = True
                                ' The walk goes group → item → CoordGeom → Line or Curve → Start,
                                ' Center and End. Any other children of an item are ignored.
                                For Each EL3 In EL2.ChildNodes.OfType(Of XmlElement)()
                                    For Each EL4 In EL3.ChildNodes.OfType(Of XmlElement)()
                                        If EL4.Name = "CoordGeom" Then
                                            For Each EL5 In EL4.ChildNodes.OfType(Of XmlElement)()
                                                Select Case EL5.Name
                                                    Case "Line"
                                                        lines = lines + 1
                                                        ' ReDim Preserve can only grow the last dimension,
                                                        ' which is why the line index is the second
                                                        ' subscript.
                                                        ReDim Preserve XMLL(2, lines)
                                                        For Each EL6 In EL5.ChildNodes.OfType(Of XmlElement)()
                                                            Select Case EL6.Name
                                                                Case "Start"
                                                                    c = EL6.InnerText
                                                                    ' Point text is split on single spaces, and the
                                                                    ' first value is stored as Y and the second as X.
                                                                    ' For example, "5000 2000" gives X 2000 and Y 5000.
                                                                    ' A point with fewer than two values throws and ends
                                                                    ' up in the Catch.
                                                                    Dim words() As String = c.Split(CType(" ", Char()))
                                                                    Dim readnum1 As Double = Val(words(0))
                                                                    Dim readnum2 As Double = Val(words(1))
                                                                    XMLL(1, lines).X = readnum2
                                                                    XMLL(1, lines).Y = readnum1
                                                                Case "End"
                                                                    c = EL6.InnerText
                                                                    Dim words() As String = c.Split(CType(" ", Char()))
                                                                    Dim readnum1 As Double = Val(words(0))
                                                                    Dim readnum2 As Double = Val(words(1))
                                                                    XMLL(2, lines).X = readnum2
                                                                    XMLL(2, lines).Y = readnum1
                                                            End Select
                                                        Next
                                                    Case "Curve"
                                                        curves = curves + 1
                                                        ReDim Preserve XMLC(7, curves)
                                                        ' A Curve without a rot attribute makes GetNamedItem
                                                        ' return Nothing, and the resulting exception
                                                        ' abandons the import through the Catch.
                                                        clk = EL5.Attributes.GetNamedItem("rot").Value
                                                        For Each EL6 In EL5.ChildNodes.OfType(Of XmlElement)()
                                                            Select Case EL6.Name
                                                                Case "Start"
                                                                    c = EL6.InnerText
                                                                    Dim words() As String = c.Split(CType(" ", Char()))
                                                                    ' Curve endpoints are added to the bounds as they
                                                                    ' are read; line endpoints are added after the walk.
                                                                    y1 = Val(words(0))
                                                                    x1 = Val(words(1))
                                                                    If x1 < XMLMinX Then XMLMinX = x1
                                                                    If y1 < XMLMinY Then XMLMinY = y1
                                                                    If x1 > XMLMaxX Then XMLMaxX = x1
                                                                    If y1 > XMLMaxY Then XMLMaxY = y1
                                                                    XMLC(1, curves) = x1
                                                                    XMLC(2, curves) = y1
                                                                Case "Center"
                                                                    c = EL6.InnerText
                                                                    Dim words() As String = c.Split(CType(" ", Char()))
                                                                    ' The radius is the distance from the start point to
                                                                    ' the centre, so it relies on Start coming before
                                                                    ' Center among the curve's children. Otherwise, x1
                                                                    ' and y1 still hold the previous curve's start.
                                                                    cnty = Val(words(0))
                                                                    cntx = Val(words(1))
                                                                    Dim startangy As Double = y1 - cnty
                                                                    Dim startangx As Double = x1 - cntx
                                                                    Dim dist As Single = Math.Sqrt((startangy ^ 2) + (startangx ^ 2))
                                                                    XMLC(5, curves) = dist
                                                                Case "End"
                                                                    c = EL6.InnerText
                                                                    Dim words() As String = c.Split(CType(" ", Char()))
                                                                    y2 = Val(words(0))
                                                                    x2 = Val(words(1))
                                                                    If x2 < XMLMinX Then XMLMinX = x2
                                                                    If y2 < XMLMinY Then XMLMinY = y2
                                                                    If x2 > XMLMaxX Then XMLMaxX = x2
                                                                    If y2 > XMLMaxY Then XMLMaxY = y2
                                                                    XMLC(3, curves) = x2
                                                                    XMLC(4, curves) = y2
                                                            End Select
                                                        Next
                                                        ' This is the angle of the centre-to-start vector,
                                                        ' measured counterclockwise from +X and placed in
                                                        ' the range above 0 up to 2π using the signs of the
                                                        ' offsets. For example, offset x −3, y 4 gives Atan
                                                        ' 0.927; since angy is positive and angx negative,
                                                        ' start becomes π − 0.927 ≈ 2.214 rad. A point due
                                                        ' east of the centre (angy 0, angx positive) comes
                                                        ' out as 2π, not 0.
                                                        Dim angy As Double = y1 - cnty
                                                        Dim angx As Double = x1 - cntx
                                                        Dim start As Double
                                                        If angx = 0 Then start = Math.PI / 2 Else start = Math.Abs(Math.Atan(angy / angx))
                                                        Select Case Math.Sign(angy)
                                                            Case -1, 0
                                                                If angx < 0 Then start = start + Math.PI Else start = (2 * Math.PI) - start
                                                            Case 1
                                                                If angx < 0 Then start = Math.PI - start Else start = start
                                                        End Select
                                                        ' The same conversion is applied to the
                                                        ' centre-to-end vector.
                                                        angy = y2 - cnty
                                                        angx = x2 - cntx
                                                        Dim finish As Double
                                                        If angx = 0 Then finish = Math.PI / 2 Else finish = Math.Abs(Math.Atan(angy / angx))
                                                        Select Case Math.Sign(angy)
                                                            Case -1, 0
                                                                If angx < 0 Then finish = finish + Math.PI Else finish = (2 * Math.PI) - finish
                                                            Case 1
                                                                If angx < 0 Then finish = Math.PI - finish Else finish = finish
                                                        End Select
                                                        ' Angles run counterclockwise, so a clockwise arc is
                                                        ' handled by swapping its ends. Adding 2π when
                                                        ' finish falls below start then gives the
                                                        ' counterclockwise sweep. For example, with start
                                                        ' 90° and end 180°, a ccw arc sweeps 90°, while a cw
                                                        ' arc swaps to 180°→90°, adds 360° and sweeps 270°.
                                                        If clk = "cw" Then
                                                            Dim hldr As Double = start
                                                            start = finish
                                                            finish = hldr
                                                        End If
                                                        If finish < start Then finish = finish + (2 * Math.PI)
                                                        XMLC(6, curves) = (finish - start) * 180 / Math.PI
                                                        ' The flag is 1 only for "cw"; any other rot value
                                                        ' gives 0.
                                                        If clk = "cw" Then XMLC(7, curves) = 1 Else XMLC(7, curves) = 0
                                                End Select
                                            Next
                                        End If
                                    Next
                                Next
                            End If
                    End Select
                Next
                ' Line endpoints join the bounds after the walk: ColumnIndex 1 and then 2 covers
                ' the start and end rows of entries 1..lines. With no lines, the inner loop does
                ' not run.
                ColumnIndex = 1
                Do
                    For CursorX = 1 To lines
                        If XMLL(ColumnIndex, CursorX).X < XMLMinX Then XMLMinX = XMLL(ColumnIndex, CursorX).X
                        If XMLL(ColumnIndex, CursorX).Y < XMLMinY Then XMLMinY = XMLL(ColumnIndex, CursorX).Y
                        If XMLL(ColumnIndex, CursorX).X > XMLMaxX Then XMLMaxX = XMLL(ColumnIndex, CursorX).X
                        If XMLL(ColumnIndex, CursorX).Y > XMLMaxY Then XMLMaxY = XMLL(ColumnIndex, CursorX).Y

                    Next
                    ColumnIndex = ColumnIndex + 1
                Loop Until ColumnIndex > 2

                ' A successful import closes the window with LandXMLFilePath still set and the
                ' arrays filled.
                Close()
            Catch ex As Exception
                ' Any exception while reading, including a malformed point or a missing rot,
                ' clears the path and XMLBackOn. The arrays may still hold partly read data.
                Msg = "XML file could not be opened successfully"
                MessageBox.Show(Msg, "LandXML Background Import")
                LandXMLFilename = ""
                LandXMLFilePath = ""
                XMLBackOn = False
                Close()
            End Try
        End If
    End Sub
    Private Sub ButHelp_Click(sender As Object, e As RoutedEventArgs) Handles ButHelp.Click
        GetHelp()
    End Sub
End Class
