' Runs a two-step LandXML background import. When the window loads, it parses the file at
' LandXMLFilePath, finds the LandXML element, rejects units that disagree with GoMetric, and
' enables a check box for each Alignments, Parcels or PlanFeatures group it finds. On Import, it
' parses the file again, repeats the root search and units check, and walks the checked groups
' down to their CoordGeom Line and Curve elements. Lines fill XMLL with start and end points,
' while curves fill XMLC with start, end, radius, sweep in degrees and a direction flag; both
' widen the XMLMin/XMLMax extents. Cancel and every failure path clear LandXMLFilename and
' LandXMLFilePath.
Imports System.Windows
Imports System.Xml

Public Class ImportLandXML
    ''' <summary>
    ''' The resolver is set to Nothing, so Load does not fetch external DTDs or entities that the
    ''' file refers to. The same document object is loaded once by PreLandXML and again by
    ''' ButImport_Click.
    ''' </summary>
    Private xmlDoc As New XmlDocument With {.XmlResolver = Nothing}
    Private anyNode As XmlNode
    ''' <summary>
    ''' Each holds the current element at one depth of the tree: EL1 is the LandXML element, EL2 one
    ''' of its groups, EL3 an item in that group, EL4 its CoordGeom, EL5 a Line or Curve, and EL6 a
    ''' point element inside it.
    ''' </summary>
    Private EL1, EL2, EL3, EL4, EL5, EL6, EL7 As XmlElement
    Private AlignName As String
    Private ParcelName As String
    Sub New()
        InitializeComponent()
        ' Sizes the window to 460 by 260, centres it across the work area and places it 40% of the
        ' way down; for a work area 1000 high, Top is (1000 - 260) * 0.4 = 296. A work area
        ' smaller than the window gives a negative offset, which is clamped to 5.
        Dim H As Double = SystemParameters.WorkArea.Height
        Dim W As Double = SystemParameters.WorkArea.Width
        Width = 460
        Height = 260
        Left = (W - Width) * 0.5
        Top = (H - Height) * 0.4
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5
        Title = "Import LandXML Background - " & LandXMLFilename
    End Sub
    ''' <summary>
    ''' Runs the pre-scan as soon as the window is shown, so the check boxes match the file before
    ''' the user can press Import.
    ''' </summary>
    Private Sub ImportLandXML_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        PreLandXML()
    End Sub
    ''' <summary>
    ''' Pre-scans the file to decide which groups can be imported; it sets the check boxes and the
    ''' Import button but stores no geometry.
    ''' </summary>
    Private Sub PreLandXML()
        Dim NoneFound As Boolean = False
        ' All three boxes start disabled and unchecked, so only groups found below turn on.
        AlignCheck.IsEnabled = False
        AlignCheck.IsChecked = False
        ParcelCheck.IsEnabled = False
        ParcelCheck.IsChecked = False
        PlanFeatureCheck.IsEnabled = False
        PlanFeatureCheck.IsChecked = False
        Try
            xmlDoc.Load(LandXMLFilePath)
            EL1 = Nothing
            ' xmlDoc.ChildNodes also holds the XML declaration and top-level comments; only a node
            ' named LandXML is taken, and at this level that can only be the document element.
            For Each anyNode In xmlDoc.ChildNodes
                If anyNode.Name = "LandXML" Then
                    EL1 = anyNode
                    Exit For
                End If
            Next
            ' Fallback for a LandXML element one level below the document root. The first child
            ' holding one is kept.
            If EL1 Is Nothing Then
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
            ' OfType(Of XmlElement) skips text, comment and whitespace nodes among the children.
            ' Project is matched only so that it is passed over.
            For Each EL2 In EL1.ChildNodes.OfType(Of XmlElement)()
                Select Case EL2.Name
                    Case "Project"
                    Case "Units"
                        ' A Units child naming the other measurement system from GoMetric stops
                        ' the scan with the names cleared; a Units element with neither Imperial
                        ' nor Metric passes.
                        For Each el3 In EL2.ChildNodes.OfType(Of XmlElement)()
                            Select Case el3.Name
                                Case "Imperial"
                                    If GoMetric Then
                                        Msg = "LandXML units are English."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        LandXMLFilename = ""
                                        LandXMLFilePath = ""
                                        Exit Sub
                                    End If
                                Case "Metric"
                                    If Not GoMetric Then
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
                        ' Despite its name, NoneFound ends True when at least one importable group
                        ' exists; each of the three group cases sets it.
                        NoneFound = True
                    Case "Parcels"
                        ParcelCheck.IsEnabled = True
                        ParcelCheck.IsChecked = True
                        NoneFound = True
                    Case "PlanFeatures"
                        PlanFeatureCheck.IsEnabled = True
                        PlanFeatureCheck.IsChecked = True
                        NoneFound = True
                End Select
            Next
            ' With no group present, Import stays disabled and the names are cleared, leaving only
            ' Cancel or Help.
            If Not NoneFound Then
                ButImport.IsEnabled = False
                LandXMLFilename = ""
                LandXMLFilePath = ""
            Else
                ButImport.IsEnabled = True
            End If
        Catch ex As Exception
            ' Any exception from Load or from the walk, such as a missing file or malformed XML,
            ' lands here and clears the names.
            Msg = "XML file could not be opened successfully"
            MessageBox.Show(Msg, "LandXML Background Import", MessageBoxButton.OK)
            LandXMLFilename = ""
            LandXMLFilePath = ""
        End Try
    End Sub
    Private Sub ButCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButCancel.Click
        LandXMLFilename = ""
        LandXMLFilePath = ""
        Me.Close()
    End Sub
    ''' <summary>
    ''' Builds the background geometry from the checked groups and closes the dialog when done.
    ''' </summary>
    Private Sub ButImport_Click(sender As Object, e As RoutedEventArgs) Handles ButImport.Click
        ' With nothing checked, the names are cleared and the dialog closes as on Cancel.
        If Not ParcelCheck.IsChecked And Not AlignCheck.IsChecked And Not PlanFeatureCheck.IsChecked Then
            LandXMLFilename = ""
            LandXMLFilePath = ""
            Me.Close()
            Exit Sub
        End If
        ' A and B hold the curve end northing and easting, C and D its start, and G and Ec its
        ' centre. They are declared once for the whole import, so they keep the previous curve's
        ' values if a curve lacks one of these children.
        Dim A, B, C, D, Ec, G As Double
        Dim tmpStr, tmpA As String
        Dim tmpI, tmpJ As Integer
        Dim dX, dY As Double
        ' tmpI and tmpJ count lines and curves. The arrays grow by one column per element, so
        ' column 0 stays unused and the filled columns run from 1 to the count.
        tmpI = 0
        tmpJ = 0
        ' Both arrays are reset even if the import later fails. In XMLL, row 1 holds line starts
        ' and row 2 line ends; in XMLC, each column holds one curve in rows 1 to 7.
        ReDim XMLL(2, 0)
        ReDim XMLC(7, 0)
        ' The extents start at opposite sentinels of ±10,000,000, so the first point read replaces
        ' both the minimum and the maximum.
        XMLMaxX = -10000000
        XMLMaxY = -10000000
        XMLMinX = 10000000
        XMLMinY = 10000000
        Try
            ' Parses the file again and repeats the pre-scan's root search and units check, so a
            ' units mismatch still stops the import; in that case the dialog stays open.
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
                        For Each el3 In EL2.ChildNodes.OfType(Of XmlElement)()
                            Select Case el3.Name
                                Case "Imperial"
                                    If GoMetric Then
                                        Msg = "LandXML units are English."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        LandXMLFilename = ""
                                        LandXMLFilePath = ""
                                        Exit Sub
                                    End If
                                Case "Metric"
                                    If Not GoMetric Then
                                        Msg = "LandXML units are Metric."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        LandXMLFilename = ""
                                        LandXMLFilePath = ""
                                        Exit Sub
                                    End If
                            End Select
                        Next
                    Case "Alignments", "Parcels", "PlanFeatures"
                        ' Only groups whose check box is ticked are read. XMLBackOn is set as soon
                        ' as one is entered, even if it holds no geometry.
                        If (EL2.Name = "Alignments" And AlignCheck.IsChecked) Or (EL2.Name = "Parcels" And ParcelCheck.IsChecked) Or (EL2.Name = "PlanFeatures" And PlanFeatureCheck.IsChecked) Then
                            XMLBackOn = True
                            For Each EL3 In EL2.ChildNodes.OfType(Of XmlElement)()
                                For Each EL4 In EL3.ChildNodes.OfType(Of XmlElement)()
                                    ' Only the CoordGeom child of each item is read; all other
                                    ' children are skipped.
                                    If EL4.Name = "CoordGeom" Then
                                        For Each EL5 In EL4.ChildNodes.OfType(Of XmlElement)()
                                            Select Case EL5.Name
                                                Case "Line"
                                                    ' Grows XMLL by one column before its points are
                                                    ' read. ReDim Preserve can only extend the last
                                                    ' dimension, which is why the element count is the
                                                    ' second index.
                                                    tmpI += 1
                                                    ReDim Preserve XMLL(2, tmpI)
                                                    For Each EL6 In EL5.ChildNodes.OfType(Of XmlElement)()
                                                        Select Case EL6.Name
                                                            Case "Start"
                                                                tmpStr = EL6.InnerText
                                                                ' Point text is split on single spaces into northing
                                                                ' then easting, and the pair is stored swapped so
                                                                ' that X is easting and Y is northing: "10 20" gives
                                                                ' X = 20, Y = 10. A point with only one value raises
                                                                ' an index error, which sends the whole import to
                                                                ' the Catch.
                                                                Dim value() As String = tmpStr.Split(New Char() {" "c})
                                                                Dim StartN As Double = Val(value(0))
                                                                Dim StartE As Double = Val(value(1))
                                                                XMLL(1, tmpI).X = StartE
                                                                XMLL(1, tmpI).Y = StartN
                                                            Case "End"
                                                                tmpStr = EL6.InnerText
                                                                Dim value() As String = tmpStr.Split(New Char() {" "c})
                                                                Dim EndN As Double = Val(value(0))
                                                                Dim EndE As Double = Val(value(1))
                                                                XMLL(2, tmpI).X = EndE
                                                                XMLL(2, tmpI).Y = EndN
                                                        End Select
                                                    Next
                                                Case "Curve"
                                                    tmpJ += 1
                                                    ReDim Preserve XMLC(7, tmpJ)
                                                    ' GetNamedItem returns Nothing for a curve with no
                                                    ' rot attribute, so reading Value throws and the
                                                    ' import goes to the Catch.
                                                    tmpA = EL5.Attributes.GetNamedItem("rot").Value
                                                    For Each EL6 In EL5.ChildNodes.OfType(Of XmlElement)()
                                                        Select Case EL6.Name
                                                            Case "Start"
                                                                ' Curve Start and End points widen the extents as
                                                                ' they are read, whereas line points are folded in
                                                                ' afterwards; the centre point never affects the
                                                                ' extents.
                                                                tmpStr = EL6.InnerText
                                                                Dim value() As String = tmpStr.Split(New Char() {" "c})
                                                                C = Val(value(0))
                                                                D = Val(value(1))
                                                                If D < XMLMinX Then XMLMinX = D
                                                                If C < XMLMinY Then XMLMinY = C
                                                                If D > XMLMaxX Then XMLMaxX = D
                                                                If C > XMLMaxY Then XMLMaxY = C
                                                                ' XMLC rows 1 and 2 hold the start easting and
                                                                ' northing, and rows 3 and 4 the end easting and
                                                                ' northing.
                                                                XMLC(1, tmpJ) = D
                                                                XMLC(2, tmpJ) = C
                                                            Case "Center"
                                                                tmpStr = EL6.InnerText
                                                                Dim value() As String = tmpStr.Split(New Char() {" "c})
                                                                G = Val(value(0))
                                                                Ec = Val(value(1))
                                                                ' The radius uses the Start values already read, so
                                                                ' it depends on Start coming before Center. It is
                                                                ' the start-to-centre distance, stored at Single
                                                                ' precision.
                                                                dY = D - Ec
                                                                dX = C - G
                                                                Dim R1 As Single = Math.Sqrt(dY ^ 2 + dX ^ 2)
                                                                XMLC(5, tmpJ) = R1
                                                            Case "End"
                                                                tmpStr = EL6.InnerText
                                                                Dim value() As String = tmpStr.Split(New Char() {" "c})
                                                                A = Val(value(0))
                                                                B = Val(value(1))
                                                                If B < XMLMinX Then XMLMinX = B
                                                                If A < XMLMinY Then XMLMinY = A
                                                                If B > XMLMaxX Then XMLMaxX = B
                                                                If A > XMLMaxY Then XMLMaxY = A
                                                                XMLC(3, tmpJ) = B
                                                                XMLC(4, tmpJ) = A
                                                        End Select
                                                    Next
                                                    ' Turns the start point's offset from the centre
                                                    ' into a direction angle in radians, measured
                                                    ' counter-clockwise from east in the range 0 to 2π.
                                                    ' Here dX is the northing difference and dY the
                                                    ' easting difference, so atan(dX/dY) is measured
                                                    ' from the easting axis. Example: with the centre at
                                                    ' (0, 0) and the start at northing 0, easting 10,
                                                    ' the angle is atan(0) = 0.
                                                    dX = C - G
                                                    dY = D - Ec
                                                    Dim ang1 As Double
                                                    ' A zero easting difference would divide by zero, so
                                                    ' the angle starts at π/2, and the sign of dX below
                                                    ' turns it into north (π/2) or south (3π/2).
                                                    If dY = 0 Then
                                                        ang1 = (Math.PI / 2)
                                                    Else
                                                        ang1 = Math.Abs(Math.Atan(dX / dY))
                                                    End If
                                                    ' The quadrant follows the signs: south-west adds π,
                                                    ' south-east becomes 2π minus the angle, north-west
                                                    ' becomes π minus it, and north-east keeps it; on
                                                    ' the east-west line, a negative easting gives π.
                                                    ' Example: northing -10, easting -10 gives π/4 + π,
                                                    ' which is 225°.
                                                    Select Case Math.Sign(dX)
                                                        Case -1
                                                            If dY < 0 Then
                                                                ang1 = ang1 + (Math.PI)
                                                            Else
                                                                ang1 = (Math.PI * 2) - ang1
                                                            End If
                                                        Case 1
                                                            If dY < 0 Then
                                                                ang1 = (Math.PI) - ang1
                                                            Else
                                                            End If
                                                        Case 0
                                                            If dY < 0 Then ang1 = Math.PI
                                                    End Select
                                                    ' Applies the same conversion to the end point.
                                                    ' Example: an end at northing 10, easting 0 from a
                                                    ' centre at (0, 0) has dY = 0, so the angle is π/2,
                                                    ' and the positive dX keeps it at 90°.
                                                    dX = A - G
                                                    dY = B - Ec
                                                    Dim ang2 As Double
                                                    If dY = 0 Then
                                                        ang2 = (Math.PI / 2)
                                                    Else
                                                        ang2 = Math.Abs(Math.Atan(dX / dY))
                                                    End If
                                                    Select Case Math.Sign(dX)
                                                        Case -1
                                                            If dY < 0 Then
                                                                ang2 = ang2 + (Math.PI)
                                                            Else
                                                                ang2 = (Math.PI * 2) - ang2
                                                            End If
                                                        Case 1
                                                            If dY < 0 Then
                                                                ang2 = (Math.PI) - ang2
                                                            Else
                                                            End If
                                                        Case 0
                                                            If dY < 0 Then ang2 = Math.PI
                                                    End Select
                                                    ' Swapping the angles for clockwise arcs lets the
                                                    ' sweep always be measured counter-clockwise from
                                                    ' the first angle to the second.
                                                    If tmpA = "cw" Then
                                                        dY = ang1
                                                        ang1 = ang2
                                                        ang2 = dY
                                                    End If
                                                    ' Example: cw from due north (90°) to due east (0°)
                                                    ' swaps to 0° and 90°, giving 90. A sweep crossing
                                                    ' east is wrapped by a full turn to stay positive.
                                                    If ang2 < ang1 Then ang2 = ang2 + (Math.PI * 2)
                                                    ' Row 6 holds the sweep in degrees. With the start
                                                    ' at 0° and the end at 90° from the examples above,
                                                    ' a counter-clockwise curve gives 90. The same
                                                    ' points clockwise swap to 90° and 0°, the end wraps
                                                    ' to 360°, and the result is 270.
                                                    XMLC(6, tmpJ) = (ang2 - ang1) * 180 / Math.PI
                                                    ' Row 7 records direction: 1 when rot is exactly
                                                    ' "cw", and 0 for any other value, including "ccw".
                                                    If tmpA = "cw" Then
                                                        XMLC(7, tmpJ) = 1
                                                    Else
                                                        XMLC(7, tmpJ) = 0
                                                    End If
                                            End Select
                                        Next
                                    End If
                                Next
                            Next
                        End If
                End Select
            Next
            ' Line endpoints are folded into the extents only after every group has been read.
            ' Rows 1 and 2 cover starts and ends, and column 0 is skipped; with no lines, tmpI is
            ' 0 and the loop does nothing.
            For Y = 1 To 2
                For X = 1 To tmpI
                    If XMLL(Y, X).X < XMLMinX Then XMLMinX = XMLL(Y, X).X
                    If XMLL(Y, X).Y < XMLMinY Then XMLMinY = XMLL(Y, X).Y
                    If XMLL(Y, X).X > XMLMaxX Then XMLMaxX = XMLL(Y, X).X
                    If XMLL(Y, X).Y > XMLMaxY Then XMLMaxY = XMLL(Y, X).Y
                Next
            Next
            ' On success the dialog closes with the name and path kept, and with XMLBackOn set if
            ' a checked group was read.
            Me.Close()
        Catch ex As Exception
            ' Any failure during the walk, including a malformed point or a missing rot attribute,
            ' clears the names and turns XMLBackOn off; XMLL and XMLC keep whatever was read
            ' before the error.
            Msg = "XML file could not be opened successfully"
            MessageBox.Show(Msg, "LandXML Background Import", MessageBoxButton.OK)
            LandXMLFilename = ""
            LandXMLFilePath = ""
            XMLBackOn = False
            Me.Close()
        End Try
    End Sub
    Private Sub ButHelp_Click(sender As Object, e As RoutedEventArgs) Handles ButHelp.Click
        GetHelp()
    End Sub
End Class
