' Imports line work from a DXF drawing, read as plain text in which each group-code line is
' followed by its value line. On load, the ENTITIES section is scanned to fill the layer list,
' alongside a list of existing lines an import can attach to. On Import, LINE, POLYLINE and
' LWPOLYLINE geometry on the chosen layer is read into the class-level start and end coordinate
' arrays. ConvertToLines then orders those segments by end-point connectivity and sets each line's
' downstream line. It can shift them onto an existing line, and it derives lengths, slopes,
' bearings, angles and default properties. State passes through those arrays and shared values
' such as CursorX, LastLineNo, BeginLine and StartingLine, so the parse must run before
' ConvertToLines, which shrinks the arrays again at the end.
Option Explicit On
Class DxfImportWindow
    ''' <summary>
    ''' A1 holds the current raw line of the file and is untyped, so Select Case can compare it both
    ''' with strings such as "LINE" and with numeric group codes such as 10, which then matches a
    ''' value line like " 10". Layer is the last layer name added while scanning, and later the
    ''' layer chosen for import.
    ''' </summary>
    Dim A1, Layer
    ''' <summary>
    ''' BeginLine is the line count before the import, or 0 for a new outfall, so imported lines
    ''' occupy BeginLine+1 to LastLineNo. StartingLine is the existing line number that the first
    ''' imported line drains into, or 0 for none.
    ''' </summary>
    Dim BeginLine, StartingLine As Integer
    ''' <summary>
    ''' Start and end coordinates of each segment, indexed by line number and named after the DXF
    ''' group codes they are read from: 10/20/30 for the start point and 11/21/31 for the end point.
    ''' </summary>
    Dim X10(), X11(), Y20(), Y21() As Double, Z30(), Z31() As Single
    ''' <summary>
    ''' Buffers that ConvertToLines fills in connection order before copying them back over the
    ''' arrays above.
    ''' </summary>
    Dim TX10(), TX11(), TY20(), TY21() As Double, TZ30(), TZ31() As Single

    Public Sub New()
        InitializeComponent()

        ' Insert code required on object creation below this point.    
        Dim sY As Double = SystemParameters.WorkArea.Height
        Dim sX As Double = SystemParameters.WorkArea.Width
        Me.Width = 460
        Me.Height = 300

        ' Centers the window horizontally and puts 40% of the spare height above it; e.g. a
        ' 1080-high work area gives Top = (1080 - 300) * 0.4 = 312.
        Left = (sX - Me.Width) * 0.5
        Top = (sY - Me.Height) * 0.4
        ' Clamps to 5 when the work area is smaller than the window.
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5
        Title = "DXF Import" & " - " & DXFLineInFileName

    End Sub

    Private Sub DXFImport_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Fills both pick lists, and closes the window if the file holds no usable lines, before
        ' Import can be pressed.
        PreDXFLinesIn()

    End Sub

    Sub PreDXFLinesIn()

        Dim DXFile As Integer
        Dim Type As String = ""
        Dim Section As String = ""
        ' Item 0 is the new-outfall choice and item k is existing line k, so ButImport_Click uses
        ' the selected index directly as a line number.
        StartLine.Items.Clear()
        StartLine.Items.Add("New Outfall")
        For CursorX = 1 To LastLineNo
            StartLine.Items.Add(Str(CursorX) & " - " & LId(CursorX))
        Next
        StartLine.SelectedIndex = 0
        ' Attaching to an existing line is only offered while Merge is checked; the two handlers
        ' below keep this in step.
        StartLine.IsEnabled = Merge.IsChecked

        LayerName.Items.Clear()
        LayerName.Items.Add("Please Choose...")
        ' Reset so that the first layer found is always added.
        Layer = Nothing
        Try
            ' FreeFile supplies an unused number for the legacy FileOpen and LineInput calls; the
            ' Finally block closes it on every path.
            DXFile = FreeFile()
            FileOpen(DXFile, DXFLineInFilePath, OpenMode.Input)

            Do Until EOF(DXFile)
                A1 = LineInput(DXFile)
                ' A section name sits on its own value line, so an exact match marks the start of
                ' the entity list, which is then read up to its ENDSEC marker.
                If A1 = "ENTITIES" Then
                    Section = "ENTITIES"
                    A1 = LineInput(DXFile)
                    Do Until A1 = "ENDSEC"
                        A1 = LineInput(DXFile)
                        Select Case A1
                            Case "LINE", "POLYLINE", "LWPOLYLINE"
                                Type = "LINE"
                                ' Group codes are right-justified to three characters, so the
                                ' layer code 8 appears as "  8", and the line after it holds the
                                ' layer name.
                                Do Until A1 = "  8"
                                    A1 = LineInput(DXFile)
                                Loop
                                A1 = LineInput(DXFile)
                                ' Compares only with the previous entity's layer, so consecutive
                                ' entities on one layer add one item, while a layer that recurs
                                ' after another layer is listed again.
                                If A1 <> Layer Then
                                    Layer = A1
                                    LayerName.Items.Add(A1)
                                End If
                            Case Else
                        End Select

                    Loop
                End If
            Loop
            FileClose(DXFile)
            LayerName.SelectedIndex = 0
            ' Either check closes the window, so a file without entities or lines never reaches
            ' the import step.
            If Section <> "ENTITIES" Then
                Msg = "No drawing entities found"
                MessageBox.Show(Msg, "DXF Import Error", MessageBoxButton.OK, MessageBoxImage.Error)
                FileClose(DXFile)
                Close()
            ElseIf Type <> "LINE" Then
                Msg = "No Lines found"
                MessageBox.Show(Msg, "DXF Import Error", MessageBoxButton.OK, MessageBoxImage.Error)
                FileClose(DXFile)
                Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(DXFile)
        End Try

    End Sub

    Private Sub Merge_Checked(sender As Object, e As RoutedEventArgs) Handles Merge.Checked
        ' Keeps the starting-line list usable only while merging.
        StartLine.IsEnabled = Merge.IsChecked
    End Sub

    Private Sub Merge_Unchecked(sender As Object, e As RoutedEventArgs) Handles Merge.Unchecked
        StartLine.IsEnabled = Merge.IsChecked
    End Sub

    Private Sub ButCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButCancel.Click
        ' Clears the shared file name and path before closing.
        DXFLineInFileName = ""
        DXFLineInFilePath = ""
        Close()
    End Sub

    Private Sub ButImport_Click(sender As Object, e As RoutedEventArgs) Handles ButImport.Click
        Dim DXFile As Integer
        Dim IsL As Boolean = False
        Dim IsF As Boolean = False

        Dim VX, VY As Double, VZ As Single
        Dim EntityType As String
        Dim Section As String = ""
        Dim Exit1 As Integer = 0
        ' With Merge checked, the chosen item's index is the existing line to attach to; NewL
        ' overrides it with 0 so the import starts a separate outfall.
        If Merge.IsChecked And StartLine.SelectedIndex < 0 Then
            Msg = "Please choose a starting line"
            MessageBox.Show(Msg, "DXF Import Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            StartLine.Focus()
            Exit Sub
        Else
            StartingLine = StartLine.SelectedIndex
            If NewL.IsChecked Then StartingLine = 0
        End If
        ' Index 0 is the "Please Choose..." prompt and cannot be imported.
        If LayerName.SelectedItem.ToString = Nothing Or LayerName.SelectedIndex = 0 Then
            Msg = "Please choose a layer name"
            MessageBox.Show(Msg, "DXF Import Error", MessageBoxButton.OK, MessageBoxImage.Warning)
            LayerName.Focus()
            Exit Sub
        Else
            Layer = LayerName.SelectedItem.ToString
        End If
        ' The arrays span 0 to Max, so existing and imported lines together fit up to Max, and
        ' each parse branch checks CursorX < Max before taking a segment.
        ReDim X10(Max), X11(Max), Y20(Max), Y21(Max), Z30(Max), Z31(Max)
        ReDim TX10(Max), TX11(Max), TY20(Max), TY21(Max), TZ30(Max), TZ31(Max)
        EntityType = Nothing
        Section = Nothing
        ' New segments are appended after the existing lines, or from 1 when starting a new
        ' outfall.
        CursorX = LastLineNo
        If NewL.IsChecked Then CursorX = 0
        Try
            DXFile = FreeFile()
            FileOpen(DXFile, DXFLineInFilePath, OpenMode.Input)
            Do Until EOF(DXFile)
                A1 = LineInput(DXFile)
                If A1 = "ENTITIES" Then
                    Section = "ENTITIES"
                    A1 = LineInput(DXFile)
                    Do Until A1 = "ENDSEC"
                        A1 = LineInput(DXFile)
                        Select Case A1
                            ' EntityType is recorded whether or not the entity is on the chosen
                            ' layer.
                            Case "LINE"
                                EntityType = "LINE"
                                Do Until A1 = "  8"
                                    A1 = LineInput(DXFile)
                                Loop
                                '******************************************************
                                A1 = LineInput(DXFile)
                                ' A segment is kept only when it is on the chosen layer; otherwise
                                ' the outer loop reads on until it meets the next entity name.
                                If A1 = Layer And CursorX < Max Then
                                    CursorX += 1
                                    ' Reads code/value pairs until group code 0, whose following
                                    ' line is the next entity name, read by the outer loop. Known
                                    ' coordinate codes fill the current index, and Case Else
                                    ' consumes the value of any other code so the pairs stay
                                    ' aligned.
                                    Do Until Exit1 = 1
                                        A1 = LineInput(DXFile)
                                        Select Case A1
                                            Case 10
                                                A1 = LineInput(DXFile)
                                                X10(CursorX) = Val(A1)
                                            Case 20
                                                A1 = LineInput(DXFile)
                                                Y20(CursorX) = Val(A1)
                                            Case 30
                                                A1 = LineInput(DXFile)
                                                Z30(CursorX) = Val(A1)
                                            Case 11
                                                A1 = LineInput(DXFile)
                                                X11(CursorX) = Val(A1)
                                            Case 21
                                                A1 = LineInput(DXFile)
                                                Y21(CursorX) = Val(A1)
                                            Case 31
                                                A1 = LineInput(DXFile)
                                                Z31(CursorX) = Val(A1)
                                            Case 0
                                                Exit1 = 1
                                            Case Else
                                                A1 = LineInput(DXFile)
                                        End Select
                                    Loop
                                    ' Reset so the next entity's loop runs.
                                    Exit1 = 0
                                End If
                                '******************************************************

                            Case "POLYLINE"
                                EntityType = "POLYLINE"
                                Do Until A1 = "  8"
                                    A1 = LineInput(DXFile)
                                Loop
                                '******************************************************
                                A1 = LineInput(DXFile)
                                ' A classic polyline stores each vertex as a VERTEX entity up to
                                ' SEQEND. IsF marks the first vertex, which is only remembered in
                                ' VX, VY and VZ. IsL marks the first segment, which starts at that
                                ' remembered vertex, and each later segment starts at the previous
                                ' one's end. Vertices (0,0), (10,0), (10,5) give (0,0)-(10,0),
                                ' then (10,0)-(10,5).
                                If A1 = Layer And CursorX < Max Then
                                    IsF = True
                                    IsL = True
                                    Do Until A1 = "SEQEND"
                                        A1 = LineInput(DXFile)
                                        If A1 = "VERTEX" Then
                                            Do Until Exit1 = 1
                                                A1 = LineInput(DXFile)
                                                Select Case A1
                                                    ' The vertex's layer code is skipped together with
                                                    ' its value.
                                                    Case 8
                                                        A1 = LineInput(DXFile)
                                                    ' The X code opens a new segment, so CursorX
                                                    ' advances here, and the Y and Z codes that follow
                                                    ' fill the same index.
                                                    Case 10
                                                        A1 = LineInput(DXFile)
                                                        If IsF = True Then
                                                            VX = Val(A1)
                                                        Else
                                                            ' At Max the vertex is not read and the polyline ends
                                                            ' there, keeping the segments already read.
                                                            If CursorX = Max Then Exit1 = 1 : Exit Select
                                                            CursorX += 1
                                                            If IsL = True Then
                                                                X10(CursorX) = VX
                                                                X11(CursorX) = Val(A1)
                                                            Else
                                                                X10(CursorX) = X11(CursorX - 1)
                                                                X11(CursorX) = Val(A1)
                                                            End If
                                                        End If
                                                    Case 20
                                                        A1 = LineInput(DXFile)
                                                        If IsF = True Then
                                                            VY = Val(A1)
                                                        Else
                                                            If IsL = True Then
                                                                Y20(CursorX) = VY
                                                                Y21(CursorX) = Val(A1)
                                                            Else
                                                                Y20(CursorX) = Y21(CursorX - 1)
                                                                Y21(CursorX) = Val(A1)
                                                            End If
                                                        End If
                                                    Case 30
                                                        A1 = LineInput(DXFile)
                                                        If IsF = True Then
                                                            VZ = Val(A1)
                                                        Else
                                                            If IsL = True Then
                                                                Z30(CursorX) = VZ
                                                                Z31(CursorX) = Val(A1)
                                                            Else
                                                                Z30(CursorX) = Z31(CursorX - 1)
                                                                Z31(CursorX) = Val(A1)
                                                            End If
                                                            ' Cleared after the Z value, so the first segment is
                                                            ' complete before later segments chain from its end.
                                                            IsL = False
                                                        End If
                                                        ' The first vertex ends at its Z value; from then on
                                                        ' each vertex closes a segment.
                                                        IsF = False
                                                    Case 0
                                                        Exit1 = 1
                                                    Case Else
                                                        A1 = LineInput(DXFile)
                                                End Select
                                            Loop
                                            Exit1 = 0
                                        End If
                                    Loop
                                End If

                            ' A lightweight polyline lists all vertices inside one entity as
                            ' repeated 10/20 pairs without Z codes. It uses the same chaining, but
                            ' completes its first segment at the Y value and ends at the next
                            ' group code 0; Z30 and Z31 keep the zero left by ReDim.
                            Case "LWPOLYLINE"
                                EntityType = "POLYLINE"
                                Do Until A1 = "  8"
                                    A1 = LineInput(DXFile)
                                Loop
                                '******************************************************
                                A1 = LineInput(DXFile)
                                If A1 = Layer And CursorX < Max Then
                                    IsF = True
                                    IsL = True
                                    Do Until Exit1 = 1
                                        A1 = LineInput(DXFile)
                                        Select Case A1
                                            Case Is = 8
                                                A1 = LineInput(DXFile)
                                            Case Is = 10
                                                A1 = LineInput(DXFile)
                                                If IsF = True Then
                                                    VX = Val(A1)
                                                Else
                                                    If CursorX = Max Then Exit1 = 1 : Exit Select
                                                    CursorX += 1
                                                    If IsL = True Then
                                                        X10(CursorX) = VX
                                                        X11(CursorX) = Val(A1)
                                                    Else
                                                        X10(CursorX) = X11(CursorX - 1)
                                                        X11(CursorX) = Val(A1)
                                                    End If
                                                End If
                                            Case Is = 20
                                                A1 = LineInput(DXFile)
                                                If IsF = True Then
                                                    VY = Val(A1)
                                                Else
                                                    If IsL = True Then
                                                        Y20(CursorX) = VY
                                                        Y21(CursorX) = Val(A1)
                                                    Else
                                                        Y20(CursorX) = Y21(CursorX - 1)
                                                        Y21(CursorX) = Val(A1)
                                                    End If
                                                    IsL = False
                                                End If
                                                ' Here the first vertex ends at its Y value, since
                                                ' there is no Z code per vertex.
                                                IsF = False
                                            Case Is = 0
                                                Exit1 = 1
                                            Case Else
                                                A1 = LineInput(DXFile)
                                        End Select
                                    Loop
                                    Exit1 = 0
                                End If
                                '******************************************************
                            Case Else

                        End Select
                    Loop
                End If
            Loop

            ' The first check catches a file without an entity section, and the second catches one
            ' with no line-type entity on any layer.
            If Section <> "ENTITIES" Then
                Msg = "No drawing entities found."
                MessageBox.Show(Msg, "DXF Import Error", MessageBoxButton.OK, MessageBoxImage.Information)
                FileClose(DXFile)
                Exit Sub
            End If
            If EntityType <> "LINE" And EntityType <> "POLYLINE" Then
                Msg = "No Line entities found"
                MessageBox.Show(Msg, "DXF Import Error", MessageBoxButton.OK, MessageBoxImage.Information)
                FileClose(DXFile)
                Exit Sub
            End If
            ' For a new outfall, CursorX is still 0 when no segment on the chosen layer was read.
            If CursorX = 0 Then
                Msg = "No Line entities found"
                MessageBox.Show(Msg, "DXF Import Error", MessageBoxButton.OK, MessageBoxImage.Information)
                FileClose(DXFile)
                Exit Sub
            End If
            ' BeginLine marks where the new lines start and is read by ConvertToLines; LastLineNo
            ' now counts existing plus imported lines.
            BeginLine = LastLineNo
            If NewL.IsChecked Then BeginLine = 0
            LastLineNo = CursorX
            ' Reaching Max means later segments were not taken; the import still goes on with the
            ' lines read.
            If LastLineNo >= Max Then
                If My.Settings.IsReg = False Then
                    Msg = "We're sorry, the Trial Version is limited to " & Max.ToString & " Lines"
                    MessageBox.Show(Msg, "Trial Version Limit Exceeded", MessageBoxButton.OK, MessageBoxImage.Information)
                Else
                    Msg = "The maximum number of Lines that can be imported was reached"
                    MessageBox.Show(Msg, "DXF Import is Limited to " & Max.ToString & " Lines", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            End If
            ' ConvertToLines reads BeginLine, StartingLine and the coordinate arrays set above,
            ' and may lower LastLineNo.
            ConvertToLines()
            INeedSaved.ProjectFile = True
            Close()
        Catch ex As Exception
            ' An unregistered copy reports the trial limit for any exception; otherwise the limit
            ' message appears only when CursorX passed Max, and the exception text in other cases.
            If My.Settings.IsReg = False Then
                Msg = "We're sorry, the Trial Version is limited to " & Max.ToString & " Lines"
                MessageBox.Show(Msg, "Trial Version Limit Exceeded", MessageBoxButton.OK, MessageBoxImage.Information)
            Else
                If CursorX > Max Then
                    Msg = "The maximum number of Lines that can be imported was exceeded."
                    MessageBox.Show(Msg, "DXF Import is Limited to " & Max.ToString & " Lines", MessageBoxButton.OK, MessageBoxImage.Information)
                Else
                    MsgBox(ex.Message)
                End If
            End If
            Close()
        Finally
            ' Runs on every exit path, including the Exit Sub returns above.
            FileClose(DXFile)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the imported segments into a network: links each to a downstream line, and reorders
    ''' them if file order does not already connect. It may move them onto an existing line, then
    ''' fills lengths, slopes, bearings, angles and default properties for BeginLine+1 to
    ''' LastLineNo.
    ''' </summary>
    Private Sub ConvertToLines()
        Dim n As Integer = 0
        Dim IsC As Boolean = False
        Dim IsL As Boolean = False
        ' Marks which original segments have been placed during reordering.
        Dim EntArray(Max) As Boolean
        Dim z, xz As Integer
        Dim X0, Y0 As Single
        ' Set when at least one imported line after the first finds no downstream match in file
        ' order.
        Dim LffFF As Boolean
        If NewL.IsChecked Then Call StartUp()
        LffFF = False
        ' Runs once; the Exit For below leaves it early to skip reordering when file order already
        ' connects.
        For ConnectingScanIndex = 1 To 1
            For CursorX = BeginLine + 1 To LastLineNo
                ReachStartXs(CursorX) = X10(CursorX)
                YcrdD(CursorX) = Y20(CursorX)
                ReachEndXs(CursorX) = X11(CursorX)
                Ycrd(CursorX) = Y21(CursorX)

                ' Searches earlier lines, nearest first and including existing ones, for one whose
                ' end lies within 2 * SiFeetFactor of this line's start in both X and Y; the first
                ' hit becomes the downstream line. A line drawn in its upstream direction
                ' therefore starts where its downstream line ends.
                For ColumnIndex = CursorX - 1 To 1 Step -1
                    If Math.Abs(X10(CursorX) - X11(ColumnIndex)) < 2 * SiFeetFactor And (Math.Abs(Y20(CursorX) - Y21(ColumnIndex))) < 2 * SiFeetFactor And CursorX <> ColumnIndex Then
                        DnsLn(CursorX) = ColumnIndex
                        Exit For
                    End If
                Next
                ' The first imported line is exempt because it is linked to StartingLine below.
                If DnsLn(CursorX) = 0 And CursorX > BeginLine + 1 Then LffFF = True
            Next
            DnsLn(BeginLine + 1) = StartingLine
            If LffFF = False Then Exit For
            LffFF = False
            ' Finds the first imported line whose start meets no other imported line's end, takes
            ' it as the most downstream segment and places it first.
            For CursorX = BeginLine + 1 To LastLineNo
                IsC = False
                For ColumnIndex = BeginLine + 1 To LastLineNo
                    If Math.Abs(X10(CursorX) - X11(ColumnIndex)) < 2 * SiFeetFactor And (Math.Abs(Y20(CursorX) - Y21(ColumnIndex))) < 2 * SiFeetFactor And CursorX <> ColumnIndex Then
                        IsC = True
                        Exit For
                    End If
                Next ColumnIndex
                If IsC = False Then Exit For
            Next CursorX
            ' CursorX still holds the index at which the search above stopped.
            TX10(BeginLine + 1) = X10(CursorX)
            TX11(BeginLine + 1) = X11(CursorX)
            TY20(BeginLine + 1) = Y20(CursorX)
            TY21(BeginLine + 1) = Y21(CursorX)
            TZ30(BeginLine + 1) = Z30(CursorX)
            TZ31(BeginLine + 1) = Z31(CursorX)

            DnsLn(BeginLine + 1) = StartingLine
            z = BeginLine + 1
            EntArray(CursorX) = True
            n = 0
            xz = 0
            ' Each pass looks at every placed position and appends at z the first unplaced segment
            ' starting at that position's end, with DnsLn pointing back to it. A pass attaches at
            ' most one segment per position, so branches need more passes: if B and C both start
            ' at root A's end, B follows A in pass 1 and C in pass 2.
            Do Until n = 1
                For CursorX = BeginLine + 1 To LastLineNo - 1
                    For ColumnIndex = BeginLine + 1 To LastLineNo
                        If Math.Abs(TX11(CursorX) - X10(ColumnIndex)) < 2 * SiFeetFactor And (Math.Abs(TY21(CursorX) - Y20(ColumnIndex))) < 2 * SiFeetFactor And Not EntArray(ColumnIndex) Then
                            z += 1
                            DnsLn(z) = CursorX
                            TX10(z) = X10(ColumnIndex)
                            TX11(z) = X11(ColumnIndex)
                            TY20(z) = Y20(ColumnIndex)
                            TY21(z) = Y21(ColumnIndex)

                            TZ30(z) = Z30(ColumnIndex)
                            TZ31(z) = Z31(ColumnIndex)
                            EntArray(ColumnIndex) = True
                            Exit For
                        End If
                    Next ColumnIndex
                Next CursorX
                IsL = False
                For CursorX = BeginLine + 1 To LastLineNo
                    If EntArray(CursorX) = False Then
                        IsL = True
                    End If
                Next CursorX
                ' Stops when every segment is placed, when z reaches LastLineNo, or after more
                ' passes than there are lines, so segments that never connect cannot keep the loop
                ' running.
                If IsL = False Or z >= LastLineNo Or xz > LastLineNo Then
                    n = 1
                End If
                xz += 1
            Loop
            ' Segments never placed are dropped by cutting LastLineNo back to the last placed
            ' index z.
            If z < LastLineNo Then
                LastLineNo = z
                Msg = "Could only properly connect" & Str(z) & " lines." & vbCr &
                    "Please check cad drawing." & vbCr & vbCr &
                    "Lines must be drawn in their upstream direction" & vbCr &
                    "and must connect at their end points." & vbCr &
                    "Only one outfall can be imported at once."
                MessageBox.Show(Msg, "DXF Import", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

            ' Copies the ordered buffers back, so each line's DnsLn now refers to an index below
            ' its own.
            For CursorX = BeginLine + 1 To LastLineNo
                X10(CursorX) = TX10(CursorX)
                X11(CursorX) = TX11(CursorX)
                Y20(CursorX) = TY20(CursorX)
                Y21(CursorX) = TY21(CursorX)

                Z30(CursorX) = TZ30(CursorX)
                Z31(CursorX) = TZ31(CursorX)
                ReachStartXs(CursorX) = X10(CursorX)

                YcrdD(CursorX) = Y20(CursorX)
                ReachEndXs(CursorX) = X11(CursorX)
                Ycrd(CursorX) = Y21(CursorX)
            Next CursorX
        Next ConnectingScanIndex
        If Merge.IsChecked = False Then
        ElseIf Merge.IsChecked = True Then

            ' With no existing line to attach to, there is nothing to shift.
            If StartingLine = 0 Then GoTo 2
            ' Shift that moves the first imported line's start onto the end of StartingLine; e.g.
            ' an existing end at (100, 50) and an imported start at (10, 20) give X0 = 90 and Y0 =
            ' 30, added to every imported point. X0 and Y0 are Single, so the shift is held to
            ' single precision.
            X0 = ReachEndXs(StartingLine) - ReachStartXs(BeginLine + 1)
            Y0 = Ycrd(StartingLine) - YcrdD(BeginLine + 1)

            For CursorX = BeginLine + 1 To LastLineNo
                ReachStartXs(CursorX) = ReachStartXs(CursorX) + X0
                YcrdD(CursorX) = YcrdD(CursorX) + Y0
                ReachEndXs(CursorX) = ReachEndXs(CursorX) + X0
                Ycrd(CursorX) = Ycrd(CursorX) + Y0
            Next CursorX
        End If
2:      For CursorX = BeginLine + 1 To LastLineNo
            ' Plan length from the possibly shifted reach coordinates; e.g. offsets of 30 and 40
            ' give 50.
            ReachLengths(CursorX) = ((ReachEndXs(CursorX) - ReachStartXs(CursorX)) ^ 2 + (Ycrd(CursorX) - YcrdD(CursorX)) ^ 2)
            ReachLengths(CursorX) = ReachLengths(CursorX) ^ 0.5
            If Elevation.IsChecked Then
                ' The start elevation goes to InvD and the end to InvU, so the slope is the rise
                ' per unit length going upstream: Z30 = 100 and Z31 = 101 over a length of 50 give
                ' 0.02. A zero-length line gets slope 0 instead of a division by zero.
                InvD(CursorX) = Z30(CursorX)
                InvU(CursorX) = Z31(CursorX)
                If ReachLengths(CursorX) > 0 Then SLInv(CursorX) = (InvU(CursorX) - InvD(CursorX)) / ReachLengths(CursorX) Else SLInv(CursorX) = 0.0
            Else
                InvD(CursorX) = 0.0
                InvU(CursorX) = 0.0
                SLInv(CursorX) = 0.0
            End If
        Next
        Dim dx, dy As Single
        Bearing(BeginLine + 1) = 0
        ' Bearing is in degrees from the X axis, with dy taken as start Y minus end Y, and 4 *
        ' Atan(1) is pi. Axis-aligned cases are set directly because dx = 0 cannot be divided, and
        ' the corrections below move Atan's -90..90 result into the right quadrant, giving -180 to
        ' 180.
        For CursorX = BeginLine + 1 To LastLineNo
            dx = ReachEndXs(CursorX) - ReachStartXs(CursorX)
            dy = YcrdD(CursorX) - Ycrd(CursorX)
            If dx = 0 Or dy = 0 Then
                Select Case dx
                    Case 0
                        Select Case dy
                            Case > 0
                                Bearing(CursorX) = 90
                            Case < 0
                                Bearing(CursorX) = -90
                            Case Else
                                Bearing(CursorX) = 0
                        End Select
                    Case > 0
                    Case < 0
                End Select
                ' dy = 0 gives 0 along +X and for a zero-length line, and 180 along -X.
                Select Case dy
                    Case 0
                        Select Case dx
                            Case >= 0
                                Bearing(CursorX) = 0
                            Case Else
                                Bearing(CursorX) = 180
                        End Select
                    Case > 0
                    Case < 0
                End Select
            Else
                Bearing(CursorX) = Math.Atan(dy / dx) * 180 / (4 * Math.Atan(1))
            End If
            ' Example: dx = -1 and dy = -1 give Atan 45, corrected to -135; dx = -1 and dy = 1
            ' give -45, corrected to 135.
            If dx < 0 And dy < 0 Then
                Bearing(CursorX) = Bearing(CursorX) - 180
            End If

            If dx < 0 And dy > 0 Then
                Bearing(CursorX) = 180 + Bearing(CursorX)
            End If
        Next

        For CursorX = BeginLine + 1 To LastLineNo
            ' Deflection from the downstream line's bearing, wrapped into -180..180; e.g. 170
            ' against -170 gives 340, wrapped to -20. A line whose DnsLn is 0 is compared with
            ' Bearing(0).
            Ang(CursorX) = Bearing(CursorX) - Bearing(DnsLn(CursorX))
            If Ang(CursorX) > 180 Then
                Ang(CursorX) = Ang(CursorX) - 360
            ElseIf Ang(CursorX) < -180 Then
                Ang(CursorX) = Ang(CursorX) + 360
            End If
        Next

        For CursorX = BeginLine + 1 To LastLineNo
            LId(CursorX) = Nothing
            BaseNodeCount(CursorX) = 1
            DQ(CursorX) = 0
            Area(CursorX) = 0
            RC(CursorX) = 0
            InTm(CursorX) = 0
            DnInl(CursorX) = DnsLn(CursorX)
            PRise(CursorX) = 0
            PSpan(CursorX) = 0
            ' Manning's n, end elevation and downstream ground elevation are copied from the
            ' previous index, so the values chain forward from the line before the import; an n of
            ' 0 falls back to DPipeNv.
            ManningN(CursorX) = ManningN(CursorX - 1)
            If ManningN(CursorX) = 0 Then ManningN(CursorX) = DPipeNv
            EndElevations(CursorX) = EndElevations(CursorX - 1)
            GroundElevationDown(CursorX) = GroundElevationDown(CursorX - 1)
            LType(CursorX) = 0
            TcMethod(CursorX) = "User"
        Next

        ' Shrinks the work arrays to two elements once their data is in the shared arrays;
        ' ButImport_Click re-dimensions them to Max on the next import.
        CursorX = 1
        ReDim X10(CursorX), X11(CursorX), Y20(CursorX), Y21(CursorX), Z30(CursorX), Z31(CursorX)
        ReDim TX10(CursorX), TX11(CursorX), TY20(CursorX), TY21(CursorX), TZ30(CursorX), TZ31(CursorX)
        ReDim EntArray(CursorX)
    End Sub

    Private Sub ButHelp_Click(sender As Object, e As RoutedEventArgs) Handles ButHelp.Click
        GetHelp()
    End Sub

End Class
