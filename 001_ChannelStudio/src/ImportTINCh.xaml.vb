Imports System.Windows
Imports System.Windows.Input
Imports System.Xml

Public Class ImportTINCh
    ''' <summary>
    ''' The XmlResolver is set to Nothing, so external resources referenced by a loaded file, such
    ''' as a DTD, are not fetched. The same document object is reloaded by both the surface listing
    ''' and the import.
    ''' </summary>
    Dim xmlDoc As New XmlDocument() With {.XmlResolver = Nothing}
    Dim anyNode As XmlNode
    Dim EL1 As XmlElement
    Dim EL2 As XmlElement
    Dim EL3 As XmlElement
    Dim EL4 As XmlElement
    Dim EL5 As XmlElement
    Dim EL6 As XmlElement
    Dim EL7 As XmlElement

    ''' <summary>
    ''' The window size is fixed at 460 by 240. It is placed centred across the work area and 40% of
    ''' the spare height down. For example, a 1920 by 1040 work area gives Left (1920-460)*0.5 = 730
    ''' and Top (1040-240)*0.4 = 320. The position is clamped to 5 when the screen is smaller than
    ''' the window.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        Dim screenHeight = System.Windows.SystemParameters.WorkArea.Height
        Dim screenWidth = System.Windows.SystemParameters.WorkArea.Width
        Width = 460
        Height = 240
        Left = (screenWidth - Me.Width) * 0.5
        Top = (screenHeight - Me.Height) * 0.4
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5
        ' The shared TINSurfaceFilename must already be set before construction, because the title
        ' is built from it here.
        Me.Title = "TIN Surface Import - " + TINSurfaceFilename
    End Sub

    ''' <summary>
    ''' The surface list is filled when the window loads rather than in the constructor, so it is
    ''' rebuilt from the shared file path each time the window opens.
    ''' </summary>
    Private Sub ImportTINCh_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        PreTINIn()
    End Sub

    ''' <summary>
    ''' Scans the shared TINSurfaceFilePath and lists every surface that has a TIN definition in the
    ''' SurfaceName combo box. Whenever the file cannot be used, it clears the shared file name and
    ''' path, so they no longer name this file.
    ''' </summary>
    Private Sub PreTINIn()

        ' SurfName is reused as scratch for each surface's name during the scan, so it is reset
        ' and the list cleared first.
        SurfName = ""
        SurfaceName.Items.Clear()
        Try

            xmlDoc.Load(TINSurfaceFilePath)
            EL1 = Nothing
            ' The LandXML element is looked for first among the document's top-level nodes, which
            ' normally finds it as the root.
            For Each anyNode In xmlDoc.ChildNodes
                If anyNode.Name = "LandXML" Then
                    EL1 = anyNode
                    Exit For
                End If
            Next

            ' When the root is not LandXML, each child of the root is searched for a LandXML
            ' child, so a LandXML element wrapped two levels down is also accepted.
            If EL1 Is Nothing Then
                For Each anyNode In xmlDoc.DocumentElement.ChildNodes
                    EL1 = anyNode.SelectSingleNode("LandXML")
                    If EL1 IsNot Nothing Then Exit For
                Next
            End If

            If EL1 Is Nothing Then
                Msg = "LandXML element not found."
                MessageBox.Show(Msg, "Land XML Import", MessageBoxButton.OK, MessageBoxImage.Error)
                TINSurfaceFilename = ""
                TINSurfaceFilePath = ""
                Exit Sub '*********************************************************
            End If

            ' The children of LandXML are visited in document order. Units are checked only where
            ' they appear before Surfaces, because the loop exits after the first Surfaces
            ' element.
            For Each EL2 In EL1.SelectNodes("*")
                Select Case EL2.Name
                    Case "Project"


                    Case "Units"
                        For Each EL3 In EL2.SelectNodes("*")
                            Select Case EL3.Name
                                ' The file's unit system must match the program's GoMetric
                                ' setting. Either mismatch stops the scan before any surface is
                                ' listed.
                                Case "Imperial"
                                    If GoMetric Then
                                        Msg = "LandXML units are English."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        TINSurfaceFilename = ""
                                        TINSurfaceFilePath = ""
                                        Exit Sub '*********************************************************
                                    End If
                                Case "Metric"
                                    If Not GoMetric Then
                                        Msg = "LandXML units are Metric."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        TINSurfaceFilename = ""
                                        TINSurfaceFilePath = ""
                                        Exit Sub '*********************************************************
                                    End If
                            End Select
                        Next
                    Case "Surfaces"
                        For Each EL3 In EL2.SelectNodes("*")
                            If EL3.Name = "Surface" Then
                                ' GetNamedItem returns Nothing when the name attribute is missing,
                                ' so reading Value throws and the Catch below reports the file as
                                ' unopenable.
                                SurfName = EL3.Attributes.GetNamedItem("name").Value

                                ' A surface is listed once for each of its Definition children
                                ' whose surfType is exactly "TIN". A surface with two such
                                ' definitions therefore appears twice, and any other surface type
                                ' is left out.
                                For Each EL4 In EL3.SelectNodes("*")
                                    Select Case EL4.Name
                                        Case "Definition"
                                            If EL4.Attributes.GetNamedItem("surfType").Value = "TIN" Then
                                                SurfaceName.Items.Add(SurfName)
                                            End If
                                    End Select
                                Next
                            End If
                        Next
                        ' Only the first Surfaces element is read; LandXML children after it are
                        ' not examined.
                        Exit For
                End Select
            Next

            SurfaceName.SelectedIndex = 0
            ' When no TIN surface was found, a text entry is put in the list to tell the user.
            If SurfaceName.Items.Count = 0 Then
                SurfaceName.Items.Add("No Surface TINs found")
                TINSurfaceFilename = ""
                TINSurfaceFilePath = ""
                Exit Sub '*********************************************************
            End If


        Catch ex As Exception
            ' Reached on any load or parse error, and also on a missing name or surfType
            ' attribute.
            Msg = "XML file could not be opened successfully"
            MessageBox.Show(Msg, "LandXML Surface TIN Import", MessageBoxButton.OK)
            TINSurfaceFilename = ""
            TINSurfaceFilePath = ""
        End Try

    End Sub

    ''' <summary>
    ''' Cancelling clears the shared file name and path and sets TINCancel before closing, leaving
    ''' SurfaceON unchanged.
    ''' </summary>
    Private Sub ButCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButCancel.Click
        TINSurfaceFilename = ""
        TINSurfaceFilePath = ""
        TINCancel = True
        Close()

    End Sub

    Private Sub ButHelp_Click(sender As Object, e As RoutedEventArgs) Handles ButHelp.Click
        GetHelp()
    End Sub


    ''' <summary>
    ''' Reloads the file and repeats the LandXML and units checks. It then reads the points and
    ''' faces of the first TIN definition of the selected surface into TINary3d and TINOrder.
    ''' SurfaceON is set True when the window closes normally and False on an exception.
    ''' </summary>
    Private Sub ButImport_Click(sender As Object, e As RoutedEventArgs) Handles ButImport.Click

        Dim TINxyz, TINOrig As String
        Dim points, faces As Integer
        Dim r, s As String

        points = 0
        faces = 0
        ' SurfaceON stays False unless the read reaches the SurfaceFound label.
        SurfaceON = False

        ' An empty selection gives Nothing, and in Visual Basic Nothing compares equal to "", so
        ' that case is stopped here too.
        SurfName = SurfaceName.SelectedItem
        If SurfName = "" Then
            Msg = "No Surface Selected"
            MessageBox.Show(Msg, "LandXML Surface TIN Import", MessageBoxButton.OK)
            Exit Sub '********************************************************
        End If
        ' The wait cursor is set here, so every exit path below sets the arrow back.
        Me.Cursor = Cursors.Wait
        Try
            xmlDoc.Load(TINSurfaceFilePath)


            EL1 = Nothing
            For Each anyNode In xmlDoc.ChildNodes
                If anyNode.Name = "LandXML" Then
                    EL1 = anyNode
                    Exit For
                End If
            Next
            If EL1 Is Nothing Then
                For Each anyNode In xmlDoc.DocumentElement.ChildNodes
                    EL1 = anyNode.SelectSingleNode("LandXML")
                    If EL1 IsNot Nothing Then Exit For
                Next
            End If

            If EL1 Is Nothing Then
                Msg = "LandXML element not found."
                MessageBox.Show(Msg, "Land XML Import", MessageBoxButton.OK, MessageBoxImage.Error)
                TINSurfaceFilename = ""
                TINSurfaceFilePath = ""
                Me.Cursor = Cursors.Arrow
                Exit Sub '*********************************************************
            End If

            For Each EL2 In EL1.SelectNodes("*")
                Select Case EL2.Name
                    Case "Project"


                    Case "Units"
                        For Each EL3 In EL2.SelectNodes("*")
                            Select Case EL3.Name
                                Case "Imperial"
                                    If GoMetric Then
                                        Msg = "LandXML units are English."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        TINSurfaceFilename = ""
                                        TINSurfaceFilePath = ""
                                        Me.Cursor = Cursors.Arrow
                                        Exit Sub '*********************************************************
                                    End If
                                Case "Metric"
                                    If Not GoMetric Then
                                        Msg = "LandXML units are Metric."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        TINSurfaceFilename = ""
                                        TINSurfaceFilePath = ""
                                        Me.Cursor = Cursors.Arrow
                                        Exit Sub '*********************************************************
                                    End If
                            End Select
                        Next
                    Case "Surfaces"
                        For Each EL3 In EL2.SelectNodes("*")
                            If EL3.Name = "Surface" Then
                                ' Only the surface whose name matches the selected text is read,
                                ' and the match is exact.
                                If EL3.Attributes.GetNamedItem("name").Value = SurfName Then

                                    For Each EL4 In EL3.SelectNodes("*")
                                        Select Case EL4.Name
                                            Case "Definition"
                                                If EL4.Attributes.GetNamedItem("surfType").Value = "TIN" Then
                                                    ' The bounds start at values that the first point
                                                    ' replaces. The elevation bounds start at -1.0E+07
                                                    ' for the maximum and 1.0E+07 for the minimum. The y
                                                    ' bounds take the same starting values as the x
                                                    ' bounds.
                                                    elevMax3d = -1.0E+07
                                                    elevMin3d = 1.0E+07
                                                    xMax3DS = -1.0E+07
                                                    xMin3DS = 1.0E+08
                                                    yMax3DS = xMax3DS
                                                    yMin3DS = xMin3DS
                                                    points = 0
                                                    ' Erase leaves TINary3d as Nothing, so the check
                                                    ' below grows the array from scratch for this
                                                    ' surface.
                                                    Erase TINary3d
                                                    For Each EL5 In EL4.SelectNodes("*")
                                                        Select Case EL5.Name

                                                            Case "Pnts"
                                                                For Each EL6 In EL5.SelectNodes("*")

                                                                    If EL6.Name = "P" Then
                                                                        points = points + 1
                                                                        r = EL6.Attributes.GetNamedItem("id").Value
                                                                        ' Points are stored at the index given by their id,
                                                                        ' read with Val, so the array's upper bound follows
                                                                        ' the largest id seen so far. For example, with the
                                                                        ' bound at 3, a point with id "7" resizes the array
                                                                        ' to 7, keeping entries 0 to 3. Non-numeric ids
                                                                        ' become 0.
                                                                        X = Val(r)
                                                                        If TINary3d Is Nothing OrElse X > UBound(TINary3d) Then ReDim Preserve TINary3d(X)
                                                                        s = EL6.InnerText
                                                                        Dim Prt() As String
                                                                        ' Splitting with an empty separator array breaks the
                                                                        ' text on any whitespace. At least three numbers are
                                                                        ' needed, or indexing throws into the Catch.
                                                                        Prt = s.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
                                                                        ' The first number goes to Y and the second to X,
                                                                        ' matching LandXML's northing-then-easting order.
                                                                        ' For example, "100.0 200.0 5.0" stores X 200, Y 100
                                                                        ' and Z 5.
                                                                        Dim y As Double = Val(Prt(0))
                                                                        Dim x1 As Double = Val(Prt(1))
                                                                        Dim z As Double = Val(Prt(2))
                                                                        TINary3d(X).X = x1
                                                                        TINary3d(X).Y = y
                                                                        TINary3d(X).Z = z
                                                                        ' Each point widens the running x, y and elevation
                                                                        ' bounds.
                                                                        If x1 > xMax3DS Then xMax3DS = x1
                                                                        If x1 < xMin3DS Then xMin3DS = x1
                                                                        If y > yMax3DS Then yMax3DS = y
                                                                        If y < yMin3DS Then yMin3DS = y
                                                                        If z > elevMax3d Then elevMax3d = z
                                                                        If z < elevMin3d Then elevMin3d = z

                                                                    End If
                                                                Next
                                                            Case "Faces"
                                                                For Each EL6 In EL5.SelectNodes("*")
                                                                    If EL6.Name = "F" Then
                                                                        ' Faces are counted from 1, so TINOrder(0) is never
                                                                        ' filled. Because faces restarts at zero in each
                                                                        ' import, the first ReDim cuts any earlier array
                                                                        ' down to two entries.
                                                                        faces = faces + 1
                                                                        ReDim Preserve TINOrder(faces)
                                                                        s = EL6.InnerText
                                                                        Dim TF() As String
                                                                        TF = s.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
                                                                        ' Each face holds three point ids, stored in X, Y
                                                                        ' and Z in order. These ids index TINary3d.
                                                                        TINOrder(faces).X = Val(TF(0))
                                                                        TINOrder(faces).Y = Val(TF(1))
                                                                        TINOrder(faces).Z = Val(TF(2))
                                                                    End If
                                                                Next
                                                        End Select
                                                    Next


                                                    ' Jumps out of all the nested loops once the first
                                                    ' TIN definition of the selected surface has been
                                                    ' read, so any later definitions are ignored.
                                                    GoTo SurfaceFound

                                                End If
                                        End Select
                                    Next


                                End If

                            End If

                        Next
                        ' As in the surface listing, nothing after the first Surfaces element is
                        ' read.
                        Exit For

                End Select
            Next
' Reached either by the jump above or when the loops finish. In both cases the surface is flagged
' as on and the window closes.
SurfaceFound:
100:        SurfaceON = True
            Me.Cursor = Cursors.Arrow
            Close()
        Catch ex As Exception
            ' Any failure, including a missing attribute or a face or point line with fewer than
            ' three values, leaves SurfaceON False. The error text is shown before closing.
            SurfaceON = False
            Me.Cursor = Cursors.Arrow
            Msg = "XML file could not be imported successfully" & vbCrLf & ex.Message
            MessageBox.Show(Msg, "LandXML Surface TIN Import", MessageBoxButton.OK, MessageBoxImage.Error)
            Close()
        End Try
    End Sub
End Class
