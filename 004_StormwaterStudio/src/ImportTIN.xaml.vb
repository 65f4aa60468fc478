Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Xml

Partial Public Class ImportTIN
    ''' <summary>
    ''' The same XmlDocument is used by PreTINIn and by both import routines. Each of them calls
    ''' Load again, which replaces the previous content, so the file is parsed once to fill the
    ''' surface list and a second time when the chosen surface is imported.
    ''' </summary>
    Private xmlDoc As New XmlDocument
    Private anyNode As XmlNode                      '1st level
    ''' <summary>
    ''' EL1 holds the LandXML element once it has been found. The other EL fields are the loop
    ''' variables for the nested levels below it, and each nested For Each overwrites them.
    ''' </summary>
    Private EL1 As XmlElement
    Private EL2 As XmlElement                       '2nd level
    Private EL3 As XmlElement                       '3rd level
    Private EL4 As XmlElement                       '4th level
    Private EL5 As XmlElement                       '5th level
    Private EL6 As XmlElement                       '6th level
    Private EL7 As XmlElement                       '7th level

    ''' <summary>
    ''' Sizes the window to 460 by 240, centres it horizontally and places it 40 percent of the way
    ''' down the work area.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim WAheight As Double = SystemParameters.WorkArea.Height
        Dim WAwidth As Double = SystemParameters.WorkArea.Width
        Width = 460
        Height = 240
        ' Worked example: with a 1920 by 1040 work area, Left = (1920 - 460) * 0.5 = 730 and Top =
        ' (1040 - 240) * 0.4 = 320.
        Left = (WAwidth - Width) * 0.5
        Top = (WAheight - Height) * 0.4
        ' When the work area is smaller than the window, the offsets go negative, so they are
        ' clamped to 5 to keep the title bar reachable.
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5
        ' TINSurfaceFilename must already be set when the window is constructed, because the title
        ' reads it here.
        Title = "TIN Surface Import - " & TINSurfaceFilename
    End Sub
    ''' <summary>
    ''' Loaded fires after the XAML controls exist, so the SurfaceName list is built before PreTINIn
    ''' fills it.
    ''' </summary>
    Private Sub ImportTIN_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Reads list of TIN surface elements in XML file.
        PreTINIn()
    End Sub
    ''' <summary>
    ''' Fills SurfaceName with the name of every Surface whose Definition has surfType TIN. It also
    ''' rejects files with no LandXML element or with units that conflict with GoMetric. Every
    ''' rejection clears the file name and path of the active set, so later code sees that no file
    ''' is chosen.
    ''' </summary>
    Private Sub PreTINIn()
        Dim FilePath As String
        ' ImportPropTIN selects between two parallel sets of globals: the unsuffixed names and the
        ' names ending in Ex. Only the set chosen here is cleared or changed.
        If ImportPropTIN Then
            SurfName = ""
            FilePath = TINSurfaceFilePath
        Else
            SurfNameEx = ""
            FilePath = TINSurfaceFilePathEx
        End If
        ' Clearing first keeps names from an earlier load from piling up if this runs again.
        SurfaceName.Items.Clear()
        Try
            ' A missing file or malformed XML throws here and goes straight to the Catch at the
            ' end.
            xmlDoc.Load(FilePath)
            EL1 = Nothing
            ' First looks for LandXML at the top level of the document. Node.Name is the qualified
            ' name, so a prefixed element such as "x:LandXML" does not match.
            For Each anyNode In xmlDoc.ChildNodes
                If anyNode.Name = "LandXML" Then
                    EL1 = anyNode
                    Exit For
                End If
            Next
            If EL1 Is Nothing Then
                ' Fallback: SelectSingleNode("LandXML") on each child of the root finds a LandXML
                ' element two levels below the root, that is, a grandchild of the root.
                For Each anyNode In xmlDoc.DocumentElement.ChildNodes
                    EL1 = anyNode.SelectSingleNode("LandXML")
                    If EL1 IsNot Nothing Then Exit For
                Next
            End If
            ' At this point neither search found LandXML, so the file is rejected and the active
            ' file name and path are cleared.
            If EL1 Is Nothing Then
                Msg = "LandXML element not found."
                MessageBox.Show(Msg, "Land XML Import", MessageBoxButton.OK, MessageBoxImage.Error)
                If ImportPropTIN Then
                    TINSurfaceFilename = ""
                    TINSurfaceFilePath = ""
                Else
                    TINSurfaceFilenameEx = ""
                    TINSurfaceFilePathEx = ""
                End If
                Return
            End If
            ' SelectNodes("*") returns element children only, so comments and whitespace text
            ' between elements are skipped.
            For Each EL2 In EL1.SelectNodes("*")
                Select Case EL2.Name
                    ' Project carries nothing this import uses and is deliberately ignored.
                    Case "Project"
                    Case "Units"
                        ' Only the presence of an Imperial or Metric child is checked, not its
                        ' attributes. Example: with GoMetric True, an Imperial child aborts the
                        ' load.
                        For Each EL3 In EL2.SelectNodes("*")
                            Select Case EL3.Name
                                Case "Imperial"
                                    If GoMetric Then
                                        Msg = "LandXML units are English."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        If ImportPropTIN Then
                                            TINSurfaceFilename = ""
                                            TINSurfaceFilePath = ""
                                        Else
                                            TINSurfaceFilenameEx = ""
                                            TINSurfaceFilePathEx = ""
                                        End If
                                        Return
                                    End If
                                Case "Metric"
                                    If Not GoMetric Then
                                        Msg = "LandXML units are Metric."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        If ImportPropTIN Then
                                            TINSurfaceFilename = ""
                                            TINSurfaceFilePath = ""
                                        Else
                                            TINSurfaceFilenameEx = ""
                                            TINSurfaceFilePathEx = ""
                                        End If
                                        Return
                                    End If
                            End Select
                        Next
                    ' Surfaces holds the surface definitions that are listed for the user.
                    Case "Surfaces"
                        'No real need to test for GeneratedSurfaces since they all have to be TIN
                        For Each EL3 In EL2.SelectNodes("*")
                            If EL3.Name = "Surface" Then
                                ' GetNamedItem returns Nothing when the attribute is absent, so a
                                ' Surface without a name attribute throws and ends up in the
                                ' Catch.
                                SurfName = EL3.Attributes.GetNamedItem("name").Value
                                For Each EL4 In EL3.SelectNodes("*")
                                    Select Case EL4.Name
                                        Case "Definition"
                                            ' Only surfaces whose Definition says surfType="TIN"
                                            ' are offered. A Surface with two TIN Definitions
                                            ' would be listed twice.
                                            If EL4.Attributes.GetNamedItem("surfType").Value = "TIN" Then
                                                SurfaceName.Items.Add(SurfName)
                                            End If
                                    End Select
                                Next
                            End If
                        Next
                        ' Leaves the LandXML child loop after the first Surfaces element. Units
                        ' must therefore come before Surfaces in the file to be checked at all.
                        Exit For
                End Select
            Next
            SurfaceName.SelectedIndex = 0
            ' If no TIN was found, a placeholder text is shown and the file name and path are
            ' cleared.
            If SurfaceName.Items.Count = 0 Then
                SurfaceName.Items.Add("No Surface TINs found")
                If ImportPropTIN Then
                    TINSurfaceFilename = ""
                    TINSurfaceFilePath = ""
                Else
                    TINSurfaceFilenameEx = ""
                    TINSurfaceFilePathEx = ""
                End If
                Return
            End If
        Catch ex As Exception
            Msg = "XML file could not be opened successfully"
            MessageBox.Show(Msg, "LandXML Surface TIN Import", MessageBoxButton.OK)
            If ImportPropTIN Then
                TINSurfaceFilename = ""
                TINSurfaceFilePath = ""
            Else
                TINSurfaceFilenameEx = ""
                TINSurfaceFilePathEx = ""
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Cancel clears the active file and sets the matching cancel flag. An import failure, by
    ''' contrast, leaves the cancel flag alone and only resets SurfaceON or SurfaceONEx.
    ''' </summary>
    Private Sub ButCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButCancel.Click
        If ImportPropTIN Then
            TINSurfaceFilename = ""
            TINSurfaceFilePath = ""
            TINCancel = True
        Else
            TINSurfaceFilenameEx = ""
            TINSurfaceFilePathEx = ""
            TINCancelEx = True
        End If
        Close()
    End Sub
    Private Sub ButHelp_Click(sender As Object, e As RoutedEventArgs) Handles ButHelp.Click
        GetHelp()
    End Sub
    ''' <summary>
    ''' Import routes to the routine that fills the global set chosen by ImportPropTIN.
    ''' </summary>
    Private Sub ButImport_Click(sender As Object, e As RoutedEventArgs) Handles ButImport.Click
        If ImportPropTIN Then
            ImportTINProp()
        Else
            ImportTINEx()
        End If
    End Sub
    ''' <summary>
    ''' Re-reads TINSurfaceFilePath and finds the Surface whose name matches the selection. It loads
    ''' that surface's points into TINary3d and its triangles into TINOrder, and records the x, y
    ''' and elevation extents. SurfaceON becomes True only on the success path and is False after
    ''' any exception.
    ''' </summary>
    Public Sub ImportTINProp()
        Dim percent As Integer
        Dim numTINs As Integer = 0
        Dim numPnts As Integer = 0
        Dim numFaces As Integer = 0
        Dim maxPntId As Integer = -1
        Dim pntX As String
        Dim pntY As String
        SurfaceON = False
        ' SelectedItem is Nothing when nothing is selected. A String holding Nothing compares
        ' equal to "" in VB, so that case is caught here too.
        SurfName = SurfaceName.SelectedItem
        If SurfName = "" Then
            Msg = "No Surface Selected"
            MessageBox.Show(Msg, "LandXML Surface TIN Import", MessageBoxButton.OK)
            Return
        End If
        Cursor = Cursors.Wait
        Try
            ' The file is loaded again rather than reusing the document from PreTINIn, so edits
            ' made to the file since the list was filled are picked up.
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
            ' The failure paths restore the arrow cursor before Return, because Cursor was set to
            ' Wait above.
            If EL1 Is Nothing Then
                Msg = "LandXML element not found."
                MessageBox.Show(Msg, "Land XML Import", MessageBoxButton.OK, MessageBoxImage.Error)
                TINSurfaceFilename = ""
                TINSurfaceFilePath = ""
                Cursor = Cursors.Arrow
                Return
            End If
            ' This repeats the same LandXML child walk and unit check as PreTINIn, now with the
            ' selected surface as the target.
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
                                        Cursor = Cursors.Arrow
                                        Return
                                    End If
                                Case "Metric"
                                    If Not GoMetric Then
                                        Msg = "LandXML units are Metric."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        TINSurfaceFilename = ""
                                        TINSurfaceFilePath = ""
                                        Cursor = Cursors.Arrow
                                        Return
                                    End If
                            End Select
                        Next
                    Case "Surfaces"
                        'No real need to test for GeneratedSurfaces since they all have to be TIN
                        For Each EL3 In EL2.SelectNodes("*")
                            If EL3.Name = "Surface" Then
                                ' Names must match exactly, including case, because String =
                                ' compares ordinally by default in VB.
                                If EL3.Attributes.GetNamedItem("name").Value = SurfName Then
                                    For Each EL4 In EL3.SelectNodes("*")
                                        Select Case EL4.Name
                                            Case "Definition"
                                                If EL4.Attributes.GetNamedItem("surfType").Value = "TIN" Then
                                                    ' The extents start at values outside any expected
                                                    ' coordinate, so the first point replaces each of
                                                    ' them.
                                                    elevMax3d = -10000000
                                                    elevMin3d = 10000000
                                                    xMax3d = -10000000
                                                    xMin3d = 100000000
                                                    yMax3d = xMax3d
                                                    yMin3d = xMin3d
                                                    numPnts = 0
                                                    maxPntId = -1
                                                    ' Pnts and Faces are read in whatever order they
                                                    ' appear under Definition. Other children, such as
                                                    ' breaklines, are ignored.
                                                    For Each EL5 In EL4.SelectNodes("*")
                                                        Select Case EL5.Name
                                                            Case "Pnts"
                                                                For Each EL6 In EL5.SelectNodes("*")
                                                                    If EL6.Name = "P" Then
                                                                        numPnts += 1
                                                                        pntX = EL6.Attributes.GetNamedItem("id").Value
                                                                        ' Val reads the leading number, and CInt rounds it.
                                                                        ' Example: id="12" gives 12, while a non-numeric id
                                                                        ' gives 0.
                                                                        CursorX = CInt(Val(pntX))
                                                                        If CursorX < 0 Then
                                                                            Throw New InvalidDataException("Invalid point id.")
                                                                        End If
                                                                        ' maxPntId starts at -1, so the first point always
                                                                        ' sizes the array. Example: ids 5 then 3 give an
                                                                        ' upper bound of 5 after the first point, and id 3
                                                                        ' then fits with no resize. ReDim Preserve keeps the
                                                                        ' values already stored.
                                                                        If CursorX > maxPntId Then
                                                                            ReDim Preserve TINary3d(CursorX)
                                                                            maxPntId = CursorX
                                                                        End If
                                                                        pntY = EL6.InnerText
                                                                        ' An empty separator array splits on any whitespace,
                                                                        ' and RemoveEmptyEntries drops runs of spaces. Fewer
                                                                        ' than three numbers makes strArray(2) throw into
                                                                        ' the Catch.
                                                                        Dim strArray() As String = pntY.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
                                                                        Dim x3d As Double = Val(strArray(0))
                                                                        Dim y3d As Double = Val(strArray(1))
                                                                        Dim elev3d As Double = Val(strArray(2))
                                                                        ' LandXML lists each point as northing, easting,
                                                                        ' elevation. The first number is therefore stored in
                                                                        ' Y and the second in X. Example: "5000 2000 101.5"
                                                                        ' gives X=2000, Y=5000, Z=101.5.
                                                                        TINary3d(CursorX).X = y3d
                                                                        TINary3d(CursorX).Y = x3d
                                                                        TINary3d(CursorX).Z = elev3d
                                                                        ' The x extents follow the stored X, which is the
                                                                        ' second number, and the y extents follow the first,
                                                                        ' so both stay consistent with TINary3d.
                                                                        If y3d > xMax3d Then
                                                                            xMax3d = y3d
                                                                        End If
                                                                        If y3d < xMin3d Then
                                                                            xMin3d = y3d
                                                                        End If
                                                                        If x3d > yMax3d Then
                                                                            yMax3d = x3d
                                                                        End If
                                                                        If x3d < yMin3d Then
                                                                            yMin3d = x3d
                                                                        End If
                                                                        If elev3d > elevMax3d Then
                                                                            elevMax3d = elev3d
                                                                        End If
                                                                        If elev3d < elevMin3d Then
                                                                            elevMin3d = elev3d
                                                                        End If
                                                                    End If
                                                                Next
                                                            ' Each F lists three point ids. Those ids index
                                                            ' TINary3d, which is why points are stored by id
                                                            ' rather than in file order.
                                                            Case "Faces"
                                                                For Each EL6 In EL5.SelectNodes("*")
                                                                    If EL6.Name = "F" Then
                                                                        numFaces += 1
                                                                        ' numFaces is incremented before use, so faces
                                                                        ' occupy indices 1 through numFaces and index 0 is
                                                                        ' never filled. Example: the first "<F>1 2 3</F>"
                                                                        ' becomes TINOrder(1) = (1, 2, 3).
                                                                        ReDim Preserve TINOrder(numFaces)
                                                                        pntY = EL6.InnerText
                                                                        Dim strArray() As String = pntY.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
                                                                        TINOrder(numFaces).X = Val(strArray(0))
                                                                        TINOrder(numFaces).Y = Val(strArray(1))
                                                                        TINOrder(numFaces).Z = Val(strArray(2))
                                                                    End If
                                                                Next
                                                        End Select
                                                    Next
                                                    ' Jumps out of all the nested loops as soon as the
                                                    ' first matching TIN Definition has been read, so
                                                    ' later surfaces are not scanned.
                                                    GoTo ImportDone
                                                End If
                                        End Select
                                    Next
                                End If
                            End If
                        Next
                        Exit For
                End Select
            Next
' Reached either by the GoTo or when the LandXML child loop ends.
ImportDone:
            percent = 100
            SurfaceON = True
            Cursor = Cursors.Arrow
            Close()
        Catch ex As Exception
            SurfaceON = False
            Cursor = Cursors.Arrow
            Msg = "XML file could not be imported successfully" & vbCrLf & ex.Message
            MessageBox.Show(Msg, "LandXML Surface TIN Import", MessageBoxButton.OK, MessageBoxImage.Error)
            Close()
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as ImportTINProp, but it reads TINSurfaceFilePathEx and fills the Ex globals:
    ''' TINary3dEx, TINOrderEx, the Ex extents and SurfaceONEx. A change to one routine usually has
    ''' to be repeated in the other.
    ''' </summary>
    Public Sub ImportTINEx()
        Dim percent As Integer
        Dim numTINs As Integer = 0
        Dim numPnts As Integer = 0
        Dim numFaces As Integer = 0
        Dim maxPntId As Integer = -1
        Dim pntX As String
        Dim pntY As String
        ' SurfaceONEx stays False unless the ImportDone path below is reached.
        SurfaceONEx = False
        SurfNameEx = SurfaceName.SelectedItem
        ' A selection of Nothing compares equal to "" here, so an empty selection stops before the
        ' file is touched.
        If SurfNameEx = "" Then
            Msg = "No Surface Selected"
            MessageBox.Show(Msg, "LandXML Surface TIN Import", MessageBoxButton.OK)
            Return
        End If
        Cursor = Cursors.Wait
        Try
            ' The Ex path is loaded again here, independent of the document PreTINIn built.
            xmlDoc.Load(TINSurfaceFilePathEx)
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
            ' The failure paths clear only the Ex file name and path and restore the arrow cursor.
            If EL1 Is Nothing Then
                Msg = "LandXML element not found."
                MessageBox.Show(Msg, "Land XML Import", MessageBoxButton.OK, MessageBoxImage.Error)
                TINSurfaceFilenameEx = ""
                TINSurfaceFilePathEx = ""
                Cursor = Cursors.Arrow
                Return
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
                                        TINSurfaceFilenameEx = ""
                                        TINSurfaceFilePathEx = ""
                                        Cursor = Cursors.Arrow
                                        Return
                                    End If
                                Case "Metric"
                                    If Not GoMetric Then
                                        Msg = "LandXML units are Metric."
                                        MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                                        TINSurfaceFilenameEx = ""
                                        TINSurfaceFilePathEx = ""
                                        Cursor = Cursors.Arrow
                                        Return
                                    End If
                            End Select
                        Next
                    Case "Surfaces"
                        'No real need to test for GeneratedSurfaces since they all have to be TIN
                        For Each EL3 In EL2.SelectNodes("*")
                            If EL3.Name = "Surface" Then
                                ' The exact, case-sensitive match is against SurfNameEx, which was
                                ' set from the list above.
                                If EL3.Attributes.GetNamedItem("name").Value = SurfNameEx Then
                                    For Each EL4 In EL3.SelectNodes("*")
                                        Select Case EL4.Name
                                            Case "Definition"
                                                If EL4.Attributes.GetNamedItem("surfType").Value = "TIN" Then
                                                    ' The Ex extents are reset here, so an earlier
                                                    ' import into the Ex set does not widen them.
                                                    elevMax3dEx = -10000000
                                                    elevMin3dEx = 10000000
                                                    xMax3dEx = -10000000
                                                    xMin3dEx = 100000000
                                                    yMax3dEx = xMax3dEx
                                                    yMin3dEx = xMin3dEx
                                                    numPnts = 0
                                                    maxPntId = -1
                                                    For Each EL5 In EL4.SelectNodes("*")
                                                        Select Case EL5.Name
                                                            Case "Pnts"
                                                                For Each EL6 In EL5.SelectNodes("*")
                                                                    If EL6.Name = "P" Then
                                                                        numPnts += 1
                                                                        pntX = EL6.Attributes.GetNamedItem("id").Value
                                                                        ' The same id rules apply as in ImportTINProp: a
                                                                        ' negative id throws, and a fractional id is rounded
                                                                        ' by CInt.
                                                                        CursorX = CInt(Val(pntX))
                                                                        If CursorX < 0 Then
                                                                            Throw New InvalidDataException("Invalid point id.")
                                                                        End If
                                                                        If CursorX > maxPntId Then
                                                                            ' TINary3dEx grows to the largest id seen so far,
                                                                            ' and ReDim Preserve keeps the values already
                                                                            ' stored.
                                                                            ReDim Preserve TINary3dEx(CursorX)
                                                                            maxPntId = CursorX
                                                                        End If
                                                                        pntY = EL6.InnerText
                                                                        Dim strArray() As String = pntY.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
                                                                        Dim x3d As Double = Val(strArray(0))
                                                                        Dim y3d As Double = Val(strArray(1))
                                                                        Dim elev3d As Double = Val(strArray(2))
                                                                        ' The swap is the same: the first number goes to Y
                                                                        ' and the second to X, matching the northing,
                                                                        ' easting order of LandXML.
                                                                        TINary3dEx(CursorX).X = y3d
                                                                        TINary3dEx(CursorX).Y = x3d
                                                                        TINary3dEx(CursorX).Z = elev3d
                                                                        If y3d > xMax3dEx Then
                                                                            xMax3dEx = y3d
                                                                        End If
                                                                        If y3d < xMin3dEx Then
                                                                            xMin3dEx = y3d
                                                                        End If
                                                                        If x3d > yMax3dEx Then
                                                                            yMax3dEx = x3d
                                                                        End If
                                                                        If x3d < yMin3dEx Then
                                                                            yMin3dEx = x3d
                                                                        End If
                                                                        If elev3d > elevMax3dEx Then
                                                                            elevMax3dEx = elev3d
                                                                        End If
                                                                        If elev3d < elevMin3dEx Then
                                                                            elevMin3dEx = elev3d
                                                                        End If
                                                                    End If
                                                                Next
                                                            Case "Faces"
                                                                For Each EL6 In EL5.SelectNodes("*")
                                                                    If EL6.Name = "F" Then
                                                                        numFaces += 1
                                                                        ' TINOrderEx also starts at index 1, because
                                                                        ' numFaces is incremented before the ReDim.
                                                                        ReDim Preserve TINOrderEx(numFaces)
                                                                        pntY = EL6.InnerText
                                                                        Dim strArray() As String = pntY.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
                                                                        TINOrderEx(numFaces).X = Val(strArray(0))
                                                                        TINOrderEx(numFaces).Y = Val(strArray(1))
                                                                        TINOrderEx(numFaces).Z = Val(strArray(2))
                                                                    End If
                                                                Next
                                                        End Select
                                                    Next
                                                    ' Only the first matching TIN Definition is read
                                                    ' before the jump.
                                                    GoTo ImportDone
                                                End If
                                        End Select
                                    Next
                                End If
                            End If
                        Next
                        Exit For
                End Select
            Next
' Reached by the GoTo or when the LandXML child loop finishes. SurfaceONEx is set True here,
' before the window closes.
ImportDone:
            percent = 100
            SurfaceONEx = True
            Cursor = Cursors.Arrow
            Close()
        Catch ex As Exception
            SurfaceONEx = False
            Cursor = Cursors.Arrow
            Msg = "XML file could not be imported successfully" & vbCrLf & ex.Message
            MessageBox.Show(Msg, "LandXML Surface TIN Import", MessageBoxButton.OK, MessageBoxImage.Error)
            Close()
        End Try
    End Sub
End Class
