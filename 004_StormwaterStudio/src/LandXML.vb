' Imports storm pipe networks from a LandXML file into the program's line arrays, and writes line
' data back out as LandXML. OpenLandXML loads the file into the shared xmlDoc, checks its units
' and counts, then calls ImportXML, which copies each Struct and Pipe into the module's 1-based S
' and P arrays. It then calls ProcessXML, which walks those arrays from each outfall upstream and
' appends one numbered line per pipe, with downstream links, lengths, slopes, bearings and
' deflections. ExportUpdate edits values in place in the xmlDoc loaded by OpenLandXML and saves it
' over XMLFilePath, so it depends on a prior open. ExportNew instead writes a whole new file from
' the line arrays, one PipeNetwork per outfall block. The EL1 to EL7 cursors, XInchPerFt and the S
' and P counts are shared by all of these routines.
Imports System.Windows

Module LandXML

    ''' <summary>
    ''' Loaded by OpenLandXML and reused by ImportXML and ExportUpdate, so those two always work on
    ''' the file most recently opened.
    ''' </summary>
    Private xmlDoc As New Xml.XmlDocument     'xml document object
    ''' <summary>
    ''' Shared loop variable for the LandXML root search; each routine that searches reassigns it.
    ''' </summary>
    Dim anyNode As Xml.XmlNode
    ''' <summary>
    ''' Element cursors by nesting depth: EL1 is the LandXML root, EL2 its children such as Units or
    ''' PipeNetworks, EL3 one PipeNetwork, EL4 Structs or Pipes, EL5 one Struct or Pipe, EL6 its
    ''' child elements and EL7 a Property under a Feature. Because they are module fields, every
    ''' routine that walks the tree overwrites them.
    ''' </summary>
    Dim EL1, EL2, EL3, EL4, EL5, EL6, EL7 As Xml.XmlElement
    ''' <summary>
    ''' One flag per imported pipe, set by ProcessXML once the pipe has been placed as a line so it
    ''' is never placed twice; index 0 is unused.
    ''' </summary>
    Private Used() As Boolean
    ''' <summary>
    ''' One flag per imported structure, set when it starts a network as its outfall or is merged
    ''' onto a coincident structure, so the outfall search in ProcessXML skips it.
    ''' </summary>
    Private OutFallUsed() As Boolean
    ''' <summary>
    ''' Diameter unit named by the file's Units element; OpenLandXML turns it into XInchPerFt.
    ''' </summary>
    Private XDiaUnit As String
    ''' <summary>
    ''' Divisor from pipe sizes in the file to the program's length unit, for example 12 for inches
    ''' and 1000 for millimeters. ProcessXML divides by it on import, and ExportUpdate and ExportNew
    ''' multiply by it on export.
    ''' </summary>
    Private XInchPerFt As Single

    ''' <summary>
    ''' Project name read at open; ExportUpdate writes it back unchanged and the no-lines message
    ''' quotes it.
    ''' </summary>
    Private projName As String
    Private projdescr As String

    ''' <summary>
    ''' Structure data, one entry per Struct, filled by ImportXML at indexes 1 to S with index 0
    ''' left empty. SInvertIn and SrefPipeIn hold up to three incoming pipes in their first index, 1
    ''' to 3, while SInvertOut and SrefPipeOut hold the one outgoing pipe. A structure with no
    ''' outgoing pipe is treated as an outfall.
    ''' </summary>
    Private SId() As String
    Private SRimElev() As Single
    ''' <summary>
    ''' Plan coordinates of the structure center; X is the second and Y the first number of the
    ''' LandXML Center text.
    ''' </summary>
    Private SXCRD() As Double
    Private SYCRD() As Double
    Private SInvertIn(,) As Single
    Private SInvertOut() As Single
    Private SrefPipeIn(,) As String
    Private SrefPipeOut() As String
    ''' <summary>
    ''' Inlet type text, later turned into a numeric code by GetSInlet, and the location text, where
    ''' Sag later sets InlSag to 1.
    ''' </summary>
    Private SInletType() As String
    Private SLocation() As String
    Private StructShape() As String
    Private StructL() As Single
    Private StructW() As Single
    ''' <summary>
    ''' Local depression as read from the file, before ProcessXML scales it by InchesPerFt.
    ''' </summary>
    Private StructInlDep() As Single
    Private StructInGw() As Single
    Private StructInGs() As Single

    ''' <summary>
    ''' Pipe data at indexes 1 to P: the name, the structure names at the pipe's start and end,
    ''' shape text, rise and span in file diameter units, Manning's n, catchment area, runoff
    ''' coefficient and inlet time.
    ''' </summary>
    Private PId() As String
    Private PrefStart() As String
    Private PrefEnd() As String
    Private XLType() As String
    Private XRise() As Single
    Private XSpan() As Single
    Private XNV() As Single
    Private XA() As Single
    Private XRC() As Single
    Private XINTM() As Single

    ''' <summary>
    ''' Counts of structures and pipes loaded so far; each is also the upper bound of its group of
    ''' arrays above.
    ''' </summary>
    Private S As Integer = 0
    Private P As Integer = 0


    ''' <summary>
    ''' Entry point for import. It loads XMLFilePath into xmlDoc, finds the LandXML element, checks
    ''' the file's units against GoMetric and counts storm pipes and structures. ImportXML and then
    ''' ProcessXML run only when all of that finishes inside the Try. Any Exit Sub before End Try,
    ''' including a unit mismatch, skips both.
    ''' </summary>
    Public Sub OpenLandXML()
        Dim PipeCount As Integer = 0
        Dim StructCount As Integer = 0
        Dim PipeNetworkCount As Integer = 0

        ' Load XML file and make sure it is a LandXML file
        Try
            ' Any exception from here on, such as a load failure or a missing attribute read
            ' through GetNamedItem, lands in the Catch below and ends the import.
            xmlDoc.Load(XMLFilePath)    'load the xml file into the document object model
            EL1 = Nothing
            ' LandXML may be the document element itself or sit one level under it, so the
            ' top-level nodes are checked first and the children of the document element second.
            For Each anyNode In xmlDoc.ChildNodes        'loop through all the nodes
                If anyNode.Name = "LandXML" Then        'find land xml tag
                    EL1 = anyNode
                    Exit For
                End If
            Next

            If EL1 Is Nothing Then      'if it's not on level 1, look deeper for landxml tag
                For Each anyNode In xmlDoc.DocumentElement.ChildNodes
                    EL1 = anyNode.SelectSingleNode("LandXML")
                    If EL1 IsNot Nothing Then Exit For
                Next
            End If
            If EL1 Is Nothing Then
                MsgBox("LandXML element not found.", 0)
                XMLFilename = Nothing
                Exit Sub
            End If

            ' SelectNodes with "*" returns only child elements, so comments and text nodes are
            ' never visited.
            For Each EL2 In EL1.SelectNodes("*")   'look to pick up the units and each PipeNetwork
                Select Case EL2.Name
                    Case "Project"
                        projName = EL2.Attributes.GetNamedItem("name").Value

                    Case "Units"
                        For Each EL3 In EL2.SelectNodes("*")
                            Select Case EL3.Name
                                Case "Imperial"
                                    ' Units must match the current program setting; the file is
                                    ' not converted between unit systems, and a mismatch stops the
                                    ' import before anything is read.
                                    If GoMetric Then
                                        Msg = "LandXML units are English. Please change your units to US Customary at the Options menu."
                                        MsgBox(Msg, vbCritical, "Incompatible Units")
                                        Exit Sub
                                    Else
                                        XDiaUnit = EL3.Attributes.GetNamedItem("diameterUnit").Value
                                    End If
                                Case "Metric"
                                    If GoMetric Then
                                        XDiaUnit = EL3.Attributes.GetNamedItem("diameterUnit").Value
                                    Else
                                        Msg = "LandXML units are Metric. Please change your units to SI at the Options menu."
                                        MsgBox(Msg, vbCritical, "Incompatible Units")
                                        Exit Sub
                                    End If
                            End Select

                            ' Runs after each child of Units. When XDiaUnit is Nothing or empty,
                            ' which Visual Basic compares equal to "", the current unit system's
                            ' default is used: inches (12) or millimeters (1000). For example,
                            ' diameterUnit centimeter gives 100, so a 45 centimeter pipe later
                            ' becomes 0.45. A unit not listed here leaves XInchPerFt unchanged.
                            Select Case XDiaUnit
                                Case ""
                                    If Not GoMetric Then
                                        XDiaUnit = "inch"
                                        XInchPerFt = 12
                                    Else
                                        XDiaUnit = "millimeter"
                                        XInchPerFt = 1000
                                    End If
                                Case "inch"
                                    XInchPerFt = 12
                                ' Sizes already in feet or meters need no scaling.
                                Case "foot", "meter", "USSurveyFoot"
                                    XInchPerFt = 1
                                Case "centimeter"
                                    XInchPerFt = 100
                                Case "millimeter"
                                    XInchPerFt = 1000
                            End Select
                        Next EL3

                    Case "PipeNetworks"
                        ' Counters restart for each PipeNetworks element, while PipeNetworkCount
                        ' keeps counting across them.
                        PipeCount = 0       'reset counters for each PipeNetwork
                        StructCount = 0
                        For Each EL3 In EL2.SelectNodes("*")
                            ' Only networks whose pipeNetType is storm are counted; a network
                            ' without that attribute throws and is handled by the Catch.
                            If EL3.Attributes.GetNamedItem("pipeNetType").Value = "storm" Then      'process only if stormwater network
                                PipeNetworkCount += 1
                                For Each EL4 In EL3.SelectNodes("*")
                                    Select Case EL4.Name
                                        Case "Structs"
                                            For Each EL5 In EL4.SelectNodes("*")
                                                Select Case EL5.Name
                                                    Case "Struct"
                                                        StructCount += 1
                                                End Select
                                            Next EL5
                                        Case "Pipes"
                                            For Each EL5 In EL4.SelectNodes("*")
                                                Select Case EL5.Name
                                                    Case "Pipe"
                                                        PipeCount += 1
                                                End Select
                                            Next EL5
                                    End Select
                                Next EL4
                            End If
                        Next EL3
                End Select
            Next EL2

            ' With no storm pipes the import stops here, before ImportXML runs.
            If PipeCount = 0 Then
                Msg = "We're sorry but no Lines were found in " & projName & "."
                MessageBox.Show(Msg, "Land XML Import", MessageBoxButton.OK)
                Exit Sub
            End If
            ' A network that drains to one outfall has one more structure than it has pipes, so
            ' across all networks structures minus networks should not exceed pipes. For example,
            ' 2 networks with 5 pipes allow up to 7 structures; an eighth triggers this warning,
            ' but the import still continues.
            If StructCount - PipeNetworkCount > PipeCount Then
                Msg = "The number of Structures (" & StructCount.ToString & ") exceeds the number of Pipes (" & PipeCount.ToString & ")."
                Msg = Msg & vbCr & vbCr & "You may experience errors on import."
                MessageBox.Show(Msg, "Importing " & PipeNetworkCount.ToString & " PipeNetworks", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

        Catch ex As Exception
            Msg = "XML file could not be opened successfully"
            MessageBox.Show(Msg, "LandXML Import", MessageBoxButton.OK)
            Exit Sub
        End Try

        ' Reached only when the Try ended without Exit Sub. ImportXML must run first because
        ' ProcessXML works only from the arrays it fills.
        ImportXML()
        ProcessXML()

    End Sub

    ''' <summary>
    ''' Rebuilds the structure and pipe arrays from xmlDoc. Each Struct and Pipe element adds one
    ''' entry, growing its arrays by one with ReDim Preserve, up to Max of each. Under On Error
    ''' Resume Next, a missing attribute or unparsable number skips just that assignment and leaves
    ''' the entry's default of 0 or Nothing. After each PipeNetwork, a network with more than one
    ''' outfall is rolled back so ProcessXML never sees it.
    ''' </summary>
    Private Sub ImportXML()
        S = 0
        P = 0
        Dim SCurveCount As Integer = 0

        ' Sizing to index 0 discards everything from an earlier import; real entries start at
        ' index 1.
        ReDim SId(S)
        ReDim SRimElev(S)
        ReDim SXCRD(S)             'Ids and Coordinates
        ReDim SYCRD(S)
        ReDim SInvertIn(3, S)      'Inverts
        ReDim SInletType(S)
        ReDim SLocation(S)
        ReDim StructShape(S)
        ReDim StructL(S)
        ReDim StructW(S)
        ReDim StructInlDep(S)
        ReDim StructInGw(S)
        ReDim StructInGs(S)
        ReDim SInvertOut(S)
        ReDim SrefPipeIn(3, S)
        ReDim SrefPipeOut(S)

        ReDim PId(P)
        ReDim PrefStart(P)
        ReDim PrefEnd(P)
        ReDim XLType(P)
        ReDim XRise(P)
        ReDim XSpan(P)
        ReDim XNV(P)
        ReDim XA(P)
        ReDim XRC(P)
        ReDim XINTM(P)

        ' Repeats the root search from OpenLandXML so EL1 points at the LandXML element before the
        ' walk.
        EL1 = Nothing
        For Each anyNode In xmlDoc.ChildNodes        'loop through all the nodes
            If anyNode.Name = "LandXML" Then        'find land xml tag
                EL1 = anyNode
                Exit For
            End If
        Next anyNode
        If EL1 Is Nothing Then                       'if it's not on level 1, look deeper for landxml tag
            For Each anyNode In xmlDoc.DocumentElement.ChildNodes
                EL1 = anyNode.SelectSingleNode("LandXML")
                If EL1 IsNot Nothing Then Exit For
            Next anyNode
        End If
        If EL1 Is Nothing Then
            MsgBox("LandXML element not found in this file.", 0)
            XMLFilename = Nothing
            XMLFilePath = Nothing
            Exit Sub
        End If

        Dim Delim As Integer
        Dim Prefix As String = Nothing

        ' From here on, each failing statement is skipped and execution continues with the next
        ' one, so one bad attribute does not stop the rest of the file from loading.
        On Error Resume Next 'if attribute is not found move to next attribute
        For Each EL2 In EL1.SelectNodes("*")
            Select Case EL2.Name
                Case "Units"
                    For Each EL3 In EL2.SelectNodes("*")
                        Select Case EL3.Name
                            Case "Imperial"
                            Case "Metric"
                        End Select
                    Next EL3

                Case "PipeNetworks"
                    ' Every child of PipeNetworks is loaded here, whatever its pipeNetType.
                    For Each EL3 In EL2.SelectNodes("*")      'cycle PipeNetworks loading Structs and Pipes
                        Prefix = EL3.Name & ": " & EL3.Attributes.GetNamedItem("name").Value
                        ' PreviousPipeCount records the structure count S and PreviousStructCount
                        ' the pipe count P before this network, so the network can be rolled back
                        ' below.
                        Dim PreviousPipeCount As Integer = S
                        Dim PreviousStructCount As Integer = P
                        For Each EL4 In EL3.SelectNodes("*")
                            Select Case EL4.Name
                                Case "Structs"
                                    For Each EL5 In EL4.SelectNodes("*")
                                        Select Case EL5.Name
                                            Case "Struct"
                                                ' Exit For leaves only this Struct loop, so once Max
                                                ' structures are held the remaining Struct elements
                                                ' are ignored while Pipes still load.
                                                If S >= Max Then Exit For
                                                ' Each new structure takes the next index, and
                                                ' SCurveCount restarts so its incoming inverts fill
                                                ' slots 1 to 3.
                                                S += 1
                                                SCurveCount = 0
                                                ReDim Preserve SId(S)
                                                ReDim Preserve SRimElev(S)
                                                ReDim Preserve SXCRD(S)
                                                ReDim Preserve SYCRD(S)
                                                ' ReDim Preserve can change only the last dimension,
                                                ' which is why the inflow slot is the first index
                                                ' and the structure index the second.
                                                ReDim Preserve SInvertIn(3, S)
                                                ReDim Preserve SInvertOut(S)
                                                ReDim Preserve SrefPipeIn(3, S)
                                                ReDim Preserve SrefPipeOut(S)
                                                ReDim Preserve SInletType(S)
                                                ReDim Preserve SLocation(S)
                                                ReDim Preserve StructShape(S)
                                                ReDim Preserve StructL(S)
                                                ReDim Preserve StructW(S)
                                                ReDim Preserve StructInlDep(S)
                                                ReDim Preserve StructInGw(S)
                                                ReDim Preserve StructInGs(S)
                                                SId(S) = EL5.Attributes.GetNamedItem("name").Value
                                                SRimElev(S) = ParseInvariant(EL5.Attributes.GetNamedItem("elevRim").Value)
                                                For Each EL6 In EL5.SelectNodes("*")
                                                    Select Case EL6.Name
                                                        ' CircStruct, RectStruct and Connection each set a
                                                        ' default inlet type. A later Feature element can
                                                        ' replace it, because children are handled in
                                                        ' document order and the last assignment wins.
                                                        Case "CircStruct"
                                                            SInletType(S) = "Manhole"
                                                            StructShape(S) = "Cir"
                                                            StructL(S) = ParseInvariant(EL6.Attributes.GetNamedItem("diameter").Value)
                                                            StructW(S) = StructL(S)
                                                        Case "RectStruct"
                                                            SInletType(S) = "Generic"
                                                            SLocation(S) = "Sag"
                                                            StructShape(S) = "Rect"
                                                            StructL(S) = ParseInvariant(EL6.Attributes.GetNamedItem("length").Value)
                                                            StructW(S) = ParseInvariant(EL6.Attributes.GetNamedItem("width").Value)
                                                        Case "InletStruct"
                                                        Case "Connection"
                                                            SInletType(S) = "None"
                                                        Case "Center"
                                                            ' Center text holds two numbers, Y first and then X,
                                                            ' separated by a space. For "5000.25 2000.50", Delim
                                                            ' is 8, SYCRD takes Val of the part before the space
                                                            ' (5000.25) and SXCRD takes Val of the rest
                                                            ' (2000.5). Val always reads a dot as the decimal
                                                            ' point.
                                                            Delim = InStr(1, EL6.InnerText, " ")
                                                            SXCRD(S) = Val(Mid(EL6.InnerText, Delim))
                                                            SYCRD(S) = Val(Left(EL6.InnerText, Delim - 1))
                                                        Case "Invert"
                                                            Prefix = EL6.Attributes.GetNamedItem("flowDir").Value
                                                            ' Up to three inflow inverts are kept per structure,
                                                            ' each with the pipe it belongs to. Every other
                                                            ' invert, including the out invert, is stored as the
                                                            ' outgoing one, and a later one replaces an earlier
                                                            ' one. All inverts of a structure whose name
                                                            ' contains StartNullStruct are stored this way.
                                                            If Prefix = "in" And SCurveCount < 3 And Not SId(S).Contains("StartNullStruct") Then                                                        'Flowdir = in for inlet structure and out for outfall struct
                                                                SCurveCount += 1
                                                                SInvertIn(SCurveCount, S) = ParseInvariant(EL6.Attributes.GetNamedItem("elev").Value)
                                                                SrefPipeIn(SCurveCount, S) = EL6.Attributes.GetNamedItem("refPipe").Value
                                                            Else
                                                                SInvertOut(S) = ParseInvariant(EL6.Attributes.GetNamedItem("elev").Value)
                                                                SrefPipeOut(S) = EL6.Attributes.GetNamedItem("refPipe").Value
                                                            End If
                                                        Case "StructFlow"
                                                            ' These depression and gutter values become the
                                                            ' inlet data that ProcessXML copies onto the line
                                                            ' whose upstream end is this structure.
                                                            StructInlDep(S) = ParseInvariant(EL6.Attributes.GetNamedItem("localDepression").Value)
                                                            StructInGs(S) = ParseInvariant(EL6.Attributes.GetNamedItem("slopeGutter").Value)
                                                            StructInGw(S) = ParseInvariant(EL6.Attributes.GetNamedItem("widthGutter").Value)
                                                        Case "Feature"
                                                            ' Only a Feature coded Inlet is read; its Property
                                                            ' children give the inlet type text for GetSInlet
                                                            ' and the location text.
                                                            If EL6.Attributes.GetNamedItem("code").Value = "Inlet" Then
                                                                For Each EL7 In EL6.SelectNodes("*")
                                                                    Prefix = EL7.Attributes.GetNamedItem("label").Value
                                                                    Select Case Prefix
                                                                        Case "Type"
                                                                            SInletType(S) = EL7.Attributes.GetNamedItem("value").Value
                                                                        Case "Location"
                                                                            SLocation(S) = EL7.Attributes.GetNamedItem("value").Value
                                                                    End Select
                                                                Next EL7
                                                            End If
                                                    End Select
                                                Next EL6
                                        End Select
                                    Next EL5
                                Case "Pipes"
                                    For Each EL5 In EL4.SelectNodes("*")
                                        Select Case EL5.Name
                                            Case "Pipe"
                                                ' As with structures, once Max pipes are held the
                                                ' remaining Pipe elements are skipped.
                                                If P >= Max Then Exit For
                                                P += 1
                                                ReDim Preserve PId(P)
                                                ReDim Preserve PrefStart(P)
                                                ReDim Preserve PrefEnd(P)
                                                ReDim Preserve XLType(P)
                                                ReDim Preserve XRise(P)
                                                ReDim Preserve XSpan(P)
                                                ReDim Preserve XNV(P)
                                                ReDim Preserve XA(P)
                                                ReDim Preserve XRC(P)
                                                ReDim Preserve XINTM(P)
                                                PId(P) = EL5.Attributes.GetNamedItem("name").Value
                                                ' refStart and refEnd name the structures at the
                                                ' pipe's ends; ProcessXML follows these names to
                                                ' order the pipes into lines.
                                                PrefStart(P) = EL5.Attributes.GetNamedItem("refStart").Value
                                                PrefEnd(P) = EL5.Attributes.GetNamedItem("refEnd").Value
                                                For Each EL6 In EL5.SelectNodes("*")
                                                    Select Case EL6.Name
                                                        ' A circular pipe has equal rise and span, both set
                                                        ' to the diameter; all sizes stay in file units
                                                        ' until ProcessXML divides them by XInchPerFt.
                                                        Case "CircPipe"
                                                            XLType(P) = "Cir"
                                                            XRise(P) = ParseInvariant(EL6.Attributes.GetNamedItem("diameter").Value)
                                                            XSpan(P) = XRise(P)
                                                            XNV(P) = ParseInvariant(EL6.Attributes.GetNamedItem("mannings").Value)
                                                        Case "ElliPipe"
                                                            XLType(P) = "Ell"
                                                            XRise(P) = ParseInvariant(EL6.Attributes.GetNamedItem("height").Value)
                                                            XSpan(P) = ParseInvariant(EL6.Attributes.GetNamedItem("span").Value)
                                                            XNV(P) = ParseInvariant(EL6.Attributes.GetNamedItem("mannings").Value)
                                                        Case "RectPipe"
                                                            XLType(P) = "Box"
                                                            XRise(P) = ParseInvariant(EL6.Attributes.GetNamedItem("height").Value)
                                                            XSpan(P) = ParseInvariant(EL6.Attributes.GetNamedItem("span").Value)
                                                            XNV(P) = ParseInvariant(EL6.Attributes.GetNamedItem("mannings").Value)
                                                        Case "InletStruct"
                                                        Case "PipeFlow"
                                                            ' These runoff inputs are copied unchanged into each
                                                            ' line's Area, RC and InTm.
                                                            XA(P) = ParseInvariant(EL6.Attributes.GetNamedItem("areaCatchment").Value)
                                                            XRC(P) = ParseInvariant(EL6.Attributes.GetNamedItem("runoffCoeff").Value)
                                                            XINTM(P) = ParseInvariant(EL6.Attributes.GetNamedItem("timeInlet").Value)
                                                    End Select
                                                Next EL6
                                        End Select
                                    Next EL5
                            End Select
                        Next EL4
                        ' Counts structures in this network that have no outgoing pipe, each of
                        ' which is an outfall. A network with two or more is rejected with a
                        ' message and dropped by restoring S and P; its entries remain in the
                        ' arrays but lie beyond the counts or are overwritten by the next network.
                        Dim OutFallCount As Integer = 0
                        For StructIndex As Integer = PreviousPipeCount + 1 To S
                            If SrefPipeOut(StructIndex) = Nothing Then OutFallCount += 1
                        Next
                        If OutFallCount > 1 Then        ' can't handle importing these
                            Msg = EL3.Name & ": " & EL3.Attributes.GetNamedItem("name").Value & " contains more than one network." & Chr(13)
                            Msg = Msg & "Only one outfall per PipeNetwork."
                            MessageBox.Show(Msg, "Cannot Import " & EL3.Name & ": " & EL3.Attributes.GetNamedItem("name").Value, MessageBoxButton.OK)
                            S = PreviousPipeCount           'reset to imported value before next network
                            P = PreviousStructCount
                        End If
                    Next EL3
            End Select
        Next EL2
        ' Restores normal error handling so later failures are raised again.
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Maps the inlet type text of structure US to the numeric code stored in Inltype: 0 for
    ''' Manhole, 1 to 7 for Curb through Headwall, 8 for None. Spellings with and without a space
    ''' are both accepted, and any other text, including Nothing, returns 0 like Manhole.
    ''' </summary>
    Private Function GetSInlet(US As Integer) As Integer
        Select Case SInletType(US)
            Case "Manhole"
                Return 0
            Case "Curb"
                Return 1
            Case "Grate"
                Return 2
            Case "Combination"
                Return 3
            Case "DropCurb", "Drop Curb"
                Return 4
            Case "DropGrate", "Drop Grate"
                Return 5
            Case "Generic"
                Return 6
            Case "OpenHeadwall", "Headwall"
                Return 7
            Case "None"
                Return 8
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Reads a LandXML number, which always uses a dot as the decimal separator.
    ''' </summary>
    Private Function ParseInvariant(Text As String) As Single
        ' Empty or non-numeric text throws; under ImportXML's On Error Resume Next that only skips
        ' the assignment, leaving the field at 0.
        Return Single.Parse(Text, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Turns the imported structures and pipes into program lines appended after the existing
    ''' LastLineNo. It first merges outfalls that lie on another structure. It then walks each
    ''' network from its outfall upstream, depth first, giving each pipe the next line number and
    ''' linking it to its downstream line through DnsLn. Last, it computes bearings and deflection
    ''' angles for the new lines. On any exception the new lines are abandoned.
    ''' </summary>
    Private Sub ProcessXML()
        ' PreviousLop is the last existing line; imported lines take the numbers PreviousLop + 1
        ' to PreviousLop + P.
        Dim PreviousLop = LastLineNo
        LastLineNo = LastLineNo + P

        ' Fresh flag arrays for this import, all False.
        ReDim Used(P)
        ReDim OutFallUsed(S)

        ReDim Preserve LXC(LastLineNo)         '            Allocate space for arrays
        ReDim Preserve LYC(LastLineNo)             'redimension arrays to collect data
        Dim Ix As Double, Iy As Double
        Dim SearDwnStrLnIdx As Boolean
        Dim I, J, K, LosingOutFall As Integer

        Dim NextId As String = Nothing

        Try
            For I = 1 To S
                ' A structure with no outgoing pipe that lies within 0.01 times SiFeetFactor of
                ' another structure in both X and Y is merged onto it. The first pipe ending at
                ' the dangling structure is redirected to the other structure and recorded among
                ' its inflows with the dangling structure's first inflow invert. The dangling
                ' structure then takes the other's name, outgoing pipe, rim and outlet invert.
                If SrefPipeOut(I) = Nothing Then
                    For ColumnIndex = 1 To S
                        ' For example, with SiFeetFactor 1, structures at (100.000, 200.005) and
                        ' (100.004, 200.000) differ by 0.004 and 0.005, both within 0.01, so they
                        ' count as the same location.
                        If Math.Abs(SXCRD(ColumnIndex) - SXCRD(I)) <= 0.01 * SiFeetFactor And Math.Abs(SYCRD(ColumnIndex) - SYCRD(I)) <= 0.01 * SiFeetFactor And ColumnIndex <> I Then
                            OutFallUsed(I) = True         'enable to fix up Id and adjust I to insure connection to system
                            For J = 1 To P
                                If PrefEnd(J) = SId(I) Then
                                    PrefEnd(J) = SId(ColumnIndex)
                                    SId(I) = SId(ColumnIndex)
                                    ' The redirected pipe goes into the first empty inflow slot of
                                    ' the other structure; if all three slots are filled it is not
                                    ' recorded there.
                                    For K = 1 To 3
                                        If SrefPipeIn(K, ColumnIndex) = Nothing Then
                                            SrefPipeIn(K, ColumnIndex) = PId(J)
                                            SInvertIn(K, ColumnIndex) = SInvertIn(1, I)
                                            Exit For
                                        End If
                                    Next K
                                    SrefPipeOut(I) = SrefPipeOut(ColumnIndex)
                                    SRimElev(I) = SRimElev(ColumnIndex)
                                    SInvertOut(I) = SInvertOut(ColumnIndex)
                                    Exit For
                                End If
                            Next J
                        End If
                    Next ColumnIndex
                End If
            Next I

            ' Each pass fills line LineNo. NextId holds the pipe placed on the previous pass, or
            ' Nothing when a new network must start at an unused outfall. Backtracking passes step
            ' LineNo back so that the same line number is used again.
            For LineNo = PreviousLop + 1 To LastLineNo               'add the new ones from xml import
                For I = 1 To S
                    If SrefPipeOut(I) = NextId And Not OutFallUsed(I) Then       ' Sorts out the structures into order
                        Exit For
                    End If
                Next I
                ' A new network starts here; its first line drains to the outfall, which is shown
                ' by DnsLn 0.
                If NextId = Nothing Then
                    OutFallUsed(I) = True
                    DnsLn(LineNo) = 0
                    DnInl(LineNo) = DnsLn(LineNo)
                End If
                ' The downstream end of the line comes from structure I: ReachStartXs and YcrdD
                ' are its X and Y, and GroundElevationDown is its rim.
                ReachStartXs(LineNo) = SXCRD(I)                     'load downstream (Out) ends first
                YcrdD(LineNo) = SYCRD(I)
                GroundElevationDown(LineNo) = SRimElev(I)                       'rim elevation
                ' The pipe direction is decided once at each new outfall. If an unused pipe ends
                ' at the outfall, pipes are followed by refEnd; if not, and one starts there, the
                ' network is taken as drawn against the flow and pipes are followed by refStart.
                ' The choice holds for the rest of that network, and when neither pipe exists the
                ' previous choice stays.
                If NextId = Nothing Then
                    For J = 1 To P          'look for a pipe that Ends at this Id
                        ' Comparing the Boolean with Nothing tests for its default, so this is
                        ' true for pipes not yet used.
                        If PrefEnd(J) = SId(I) And Used(J) = Nothing Then           'look for an unused pipe
                            SearDwnStrLnIdx = Nothing
                            Exit For
                        End If
                    Next
                    If J > P Then
                        For J = 1 To P      'look for a pipe that Starts at this Id
                            If PrefStart(J) = SId(I) And Used(J) = Nothing Then
                                SearDwnStrLnIdx = True
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' Takes the first unused pipe that ends at structure I (or starts there, in a
                ' reversed network) and marks it used; J greater than P means none is left.
                If SearDwnStrLnIdx = Nothing Then
                    For J = 1 To P
                        If PrefEnd(J) = SId(I) And Used(J) = Nothing Then Used(J) = True : Exit For   'look for an unused pipe
                    Next
                Else
                    For J = 1 To P      'look for a pipe that Starts at this Id
                        If PrefStart(J) = SId(I) And Used(J) = Nothing Then Used(J) = True : Exit For
                    Next
                End If
                If J <= P Then
                    'load downstream invert elevation
                    LId(LineNo) = PId(J)        'use the start coordinates for the inlet (upstream) end of the line
                    For K = 1 To 3
                        If SrefPipeIn(K, I) = PId(J) Then InvD(LineNo) = SInvertIn(K, I)
                    Next
                    ManningN(LineNo) = XNV(J)
                    ' A Manning's n of 0, including a missing value, falls back to the default
                    ' DPipeNv.
                    If ManningN(LineNo) = Nothing Then ManningN(LineNo) = DPipeNv
                    BaseNodeCount(LineNo) = 1
                    ' Guards against a zero divisor when no unit was set. For example, a 24 inch
                    ' rise with XInchPerFt 12 becomes 2, and 600 millimeters with 1000 becomes
                    ' 0.6.
                    If XInchPerFt = 0 Then XInchPerFt = InchesPerFt
                    PRise(LineNo) = XRise(J) / XInchPerFt
                    PSpan(LineNo) = XSpan(J) / XInchPerFt
                    ' Shape codes stored in LType are 0 for circular, 1 for box and 2 for
                    ' elliptical; unknown text becomes circular.
                    Select Case XLType(J)
                        Case "Cir" ' circ pipe
                            LType(LineNo) = 0
                        Case "Box" ' box pipe
                            LType(LineNo) = 1
                        Case "Ell" ' elli pipe
                            LType(LineNo) = 2
                        Case Else
                            LType(LineNo) = 0
                    End Select
                    Area(LineNo) = XA(J)
                    RC(LineNo) = XRC(J)
                    InTm(LineNo) = XINTM(J)
                    TcMethod(LineNo) = "User"
                    ' The downstream line is the earlier imported line whose upstream structure
                    ' InLid is the structure this pipe flows into: its refEnd, or its refStart in
                    ' a reversed network. Only lines placed earlier are searched, so a line's
                    ' downstream line always has a smaller number. If several lines match, the
                    ' last one wins.
                    For ColumnIndex = PreviousLop + 1 To LineNo - 1
                        If SearDwnStrLnIdx = Nothing Then
                            If PrefEnd(J) = InLid(ColumnIndex) Then                               ' find what downstream line this pipe is going to
                                DnsLn(LineNo) = ColumnIndex
                                DnInl(LineNo) = DnsLn(LineNo)
                            End If
                        Else
                            If PrefStart(J) = InLid(ColumnIndex) Then                               ' find what downstream line this pipe is going to
                                DnsLn(LineNo) = ColumnIndex
                                DnInl(LineNo) = DnsLn(LineNo)
                            End If
                        End If
                    Next
                    ' The upstream structure is the first one whose outgoing pipe is this pipe; if
                    ' there is none, LosingOutFall ends at S + 1 and the reads below throw into
                    ' the Catch.
                    For LosingOutFall = 1 To S      'pick up the inlet invert elevation
                        If SrefPipeOut(LosingOutFall) = PId(J) Then Exit For
                    Next
                    InLid(LineNo) = SId(LosingOutFall)          'add inlet coordinates
                    InvU(LineNo) = SInvertOut(LosingOutFall)
                    ReachEndXs(LineNo) = SXCRD(LosingOutFall)
                    Ycrd(LineNo) = SYCRD(LosingOutFall)
                    EndElevations(LineNo) = SRimElev(LosingOutFall)        'inlet rim elev
                    ' Plan length from the two ends; ends at (0, 0) and (30, 40) give the square
                    ' root of 900 + 1600, which is 50.
                    ReachLengths(LineNo) = Math.Pow(ReachEndXs(LineNo) - ReachStartXs(LineNo), 2) + Math.Pow(Ycrd(LineNo) - YcrdD(LineNo), 2)
                    ReachLengths(LineNo) = Math.Pow(ReachLengths(LineNo), 0.5)
                    ' Positive when the upstream invert is higher; with InvU 101.0, InvD 100.5 and
                    ' a length of 50 the slope is 0.01.
                    SLInv(LineNo) = (InvU(LineNo) - InvD(LineNo)) / ReachLengths(LineNo)         'invert slope
                    ' The line's inlet data comes from its upstream structure, with the type text
                    ' turned into a code by GetSInlet.
                    Inltype(LineNo) = GetSInlet(LosingOutFall)
                    ' Local depression is read in feet (or meters) and stored scaled by
                    ' InchesPerFt. For example, 0.25 ft × 12 = 3 inches. ExportNew divides by
                    ' InchesPerFt to reverse this.
                    DepInl(LineNo) = StructInlDep(LosingOutFall) * InchesPerFt          'inlet depression
                    InGs(LineNo) = StructInGs(LosingOutFall)                    'gutter slope
                    InGw(LineNo) = StructInGw(LosingOutFall)                    'gutter width
                    ' Spread, cross slope, throat height and gutter n are not read from the file,
                    ' so program defaults are used.
                    InSw(LineNo) = DefaultSw          'set structure defaults
                    InSx(LineNo) = DefaultSx
                    InTh(LineNo) = DThroatHt
                    GutterNv(LineNo) = DGutterNv
                    If SLocation(LosingOutFall) = "Sag" Then
                        InlSag(LineNo) = 1
                    Else
                        InlSag(LineNo) = 0
                    End If
                    ' The next pass looks for the structure whose outlet is this pipe and
                    ' continues upstream from there.
                    NextId = PId(J)
                Else    ' must be unconnected fix up a lost outfall SrefPipeOut is set to nothing in the prior sub instead of an actual value
                    ' Backtracking finds the structure that lists NextId, the last pipe placed, as
                    ' an inflow; that is the pipe's downstream structure. NextId then becomes the
                    ' pipe leaving that structure, and stepping LineNo back makes the next pass
                    ' retry its other unused inflows under the same line number. If no pipe leaves
                    ' it, that structure is the outfall, so NextId becomes Nothing and the next
                    ' pass starts another network. In a reversed network, refStart and refEnd swap
                    ' roles.
                    Dim FoundId As Integer = 0
                    For I = 1 To S
                        For K = 1 To 3
                            If SrefPipeIn(K, I) = NextId Then
                                For J = 1 To P
                                    If Not SearDwnStrLnIdx Then
                                        If PrefStart(J) = SId(I) Then       'find the correct start of line
                                            NextId = PId(J)
                                            LineNo = LineNo - 1 'reset for equivalent to a matching coordinate
                                            Exit For
                                        End If
                                    Else
                                        If PrefEnd(J) = SId(I) Then         'find the correct end of line
                                            NextId = PId(J)
                                            LineNo = LineNo - 1
                                            Exit For
                                        End If
                                    End If
                                Next
                                If J > P Then                ' we would normally increase the line no but we aren't finding any new pipes
                                    NextId = Nothing
                                    LineNo = LineNo - 1
                                    FoundId = 1
                                Else          ' found the right pipe
                                    FoundId = 1
                                End If
                                Exit For
                            End If
                        Next K
                        If FoundId = 1 Then Exit For
                    Next
                    ' When no structure lists NextId as an inflow, the next pass starts from a new
                    ' outfall.
                    If FoundId = 0 Then NextId = Nothing
                    FoundId = 0
                End If
            Next LineNo

            'next do bearing and deflection angle of input data 
            For CursorX = PreviousLop + 1 To LastLineNo
                ' Bearing in degrees is measured from the X axis. Ix is the upstream X minus the
                ' downstream X, and Iy is the downstream Y minus the upstream Y. Math.Atan returns
                ' only -90 to 90, and 4 * Atan(1) equals pi.
                Ix = ReachEndXs(CursorX) - ReachStartXs(CursorX)     'compute changes
                Iy = YcrdD(CursorX) - Ycrd(CursorX)
                ' Zero components are handled without dividing: an Ix of 0 gives 90 or -90 by the
                ' sign of Iy, and an Iy of 0 gives 0 for Ix of zero or more and 180 for a negative
                ' Ix.
                If Ix = 0 Or Iy = 0 Then            '  catch divide by zero errors
                    Select Case Ix
                        Case 0
                            Select Case Iy
                                Case Is > 0
                                    Bearing(CursorX) = 90
                                Case Is < 0
                                    Bearing(CursorX) = -90
                                Case Else
                                    Bearing(CursorX) = 0
                            End Select
                    End Select
                    Select Case Iy
                        Case 0
                            Select Case Ix
                                Case Is >= 0
                                    Bearing(CursorX) = 0
                                Case Else
                                    Bearing(CursorX) = 180
                            End Select
                    End Select
                Else
                    Bearing(CursorX) = (Math.Atan(Iy / Ix)) * 180 / (4 * Math.Atan(1))         'compute bearing angle
                End If
                ' Moves the Atan result into the correct quadrant when Ix is negative. For Ix -10
                ' and Iy -10, Atan gives 45, so the bearing is -135; for Ix -10 and Iy 10, it
                ' gives -45, so 135. Results lie from -180 to 180.
                If Ix < 0 And Iy < 0 Then Bearing(CursorX) = Bearing(CursorX) - 180
                If Ix < 0 And Iy > 0 Then Bearing(CursorX) = 180 + Bearing(CursorX)
            Next

            For CursorX = PreviousLop + 1 To LastLineNo            'compute deflection is current line - inlet line
                ' Deflection is this line's bearing minus that of its downstream line, wrapped
                ' into -180 to 180; for 170 and -170 the raw 340 becomes -20. A line draining to
                ' an outfall uses Bearing(0).
                Ang(CursorX) = Bearing(CursorX) - Bearing(DnsLn(CursorX))
                If Ang(CursorX) > 180 Then
                    Ang(CursorX) = Ang(CursorX) - 360
                ElseIf Ang(CursorX) < -180 Then
                    Ang(CursorX) = Ang(CursorX) + 360
                End If
            Next

            ' Flags the project file as needing to be saved and leaves LineNo on the last imported
            ' line.
            INeedSaved.ProjectFile = True
            LineNo = LastLineNo

        Catch ex As Exception
            ' An unregistered copy reports every failure as the line limit; a registered one shows
            ' the exception text.
            If My.Settings.IsReg = Nothing Then
                Msg = "We're sorry. The Trial verison is limited to " & Max.ToString & " Lines."
                MessageBox.Show(Msg, "File exceeds " & Max.ToString & " Lines. Cannot Import.", MessageBoxButton.OK)
            Else
                Msg = "An error occurred processing this XML Import."
                Msg = Msg & vbCr & vbCr & ex.Message
                MessageBox.Show(Msg, "LandXML Import Error", MessageBoxButton.OK)
            End If
            ' Drops the partly built lines by restoring the line count and clearing the import
            ' counts; values already written into the line arrays beyond PreviousLop are left in
            ' place.
            LastLineNo = PreviousLop
            LineNo = LastLineNo
            P = 0
            S = 0
            ReDim Used(P)
            ReDim OutFallUsed(S)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Writes current line results back into the LandXML tree loaded by OpenLandXML and saves it
    ''' over XMLFilePath. A structure is matched by name to a line's upstream structure InLid;
    ''' otherwise it is matched as the outfall receiving a line with DnsLn 0. Pipes are matched by
    ''' LId. Under On Error Resume Next, setting Value on a missing attribute fails and is skipped,
    ''' so only existing attributes change, and structures that match no line stay as they were.
    ''' </summary>
    Public Sub ExportUpdate()           'exports updated inverts, rim elevation, and relative coordinates
        Dim NextId As String = ""
        Dim Prefix As String

        '    Finds landxml node "Landxml"
        EL1 = Nothing
        For Each anyNode In xmlDoc.ChildNodes        'loop through all the nodes
            If anyNode.Name = "LandXML" Then        'find land xml tag
                EL1 = anyNode
                Exit For
            End If
        Next anyNode
        If EL1 Is Nothing Then                       'if it's not on level 1, look deeper for landxml tag
            For Each anyNode In xmlDoc.DocumentElement.ChildNodes
                EL1 = anyNode.SelectSingleNode("LandXML")
                If EL1 IsNot Nothing Then Exit For
            Next anyNode
        End If
        If EL1 Is Nothing Then
            MsgBox("LandXML element not found.", 0)
            XMLFilename = Nothing
            XMLFilePath = Nothing
            Exit Sub
        End If

        On Error Resume Next 'if attribute is not found move to next attribute

        For Each EL2 In EL1.SelectNodes("*")
            Select Case EL2.Name
                Case "Project"
                    ' Writes back the project name read at open.
                    EL2.Attributes.GetNamedItem("name").Value = projName

                Case "PipeNetworks"
                    For Each EL3 In EL2.SelectNodes("*")      'cycle PipeNetworks loading Structs and Pipes
                        Prefix = EL3.Name & ": " & EL3.Attributes.GetNamedItem("name").Value
                        For Each EL4 In EL3.SelectNodes("*")
                            Select Case EL4.Name
                                Case "Structs"
                                    For Each EL5 In EL4.SelectNodes("*")
                                        Select Case EL5.Name
                                            Case "Struct"
                                                ' Looks for a line whose upstream structure has this
                                                ' Struct's name; the search leaves CursorX on that
                                                ' line, and the writes below use it.
                                                For CursorX = 1 To LastLineNo
                                                    NextId = Nothing
                                                    If InLid(CursorX) = EL5.Attributes.GetNamedItem("name").Value Then         'Find structure inlet
                                                        NextId = InLid(CursorX)
                                                        Exit For
                                                    End If
                                                Next
                                                If NextId = Nothing Then                                    'if nothing look for a Pipe
                                                    ' A structure that is not an inlet of any line is
                                                    ' the outfall if one of its in inverts refers to a
                                                    ' line that drains to an outfall (DnsLn 0); CursorX
                                                    ' is left on that line.
                                                    For Each EL6 In EL5.SelectNodes("*")
                                                        If EL6.Name = "Invert" Then
                                                            For CursorX = 1 To LastLineNo
                                                                Prefix = EL6.Attributes.GetNamedItem("flowDir").Value
                                                                If EL6.Attributes.GetNamedItem("refPipe").Value = LId(CursorX) _
                                                                And Prefix = "in" And DnsLn(CursorX) = 0 Then 'Find outfall
                                                                    NextId = "Outfall"
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        If NextId = "Outfall" Then Exit For
                                                    Next EL6

                                                    If NextId = "Outfall" Then                                  'Found in/Outfall Struct
                                                        EL6 = Nothing

                                                        'update the centerline coordinates
                                                        EL5.Attributes.GetNamedItem("elevRim").Value = Format(GroundElevationDown(CursorX), UnitFormat)       'Rim elevation
                                                        EL5.Attributes.GetNamedItem("elevSump").Value = Format(InvD(CursorX), UnitFormat)     'Invert Elevation
                                                        ' Center text is written Y first and X second, the
                                                        ' order ImportXML reads. In inverts take the line's
                                                        ' downstream invert InvD, and the rim comes from
                                                        ' GroundElevationDown.
                                                        For Each EL6 In EL5.SelectNodes("*")
                                                            Select Case EL6.Name
                                                                Case "CircStruct"
                                                                Case "InletStruct"
                                                                Case "OutletStruct"
                                                                Case "Connection"
                                                                Case "Center"
                                                                    EL6.InnerText = Format(YcrdD(CursorX), UnitFormat) & " " & Format(ReachStartXs(CursorX), UnitFormat)
                                                                Case "Invert"
                                                                    Prefix = EL6.Attributes.GetNamedItem("flowDir").Value
                                                                    If Prefix = "in" Then                                                        'Flowdir = in set invert elevation
                                                                        EL6.Attributes.GetNamedItem("elev").Value = Format(InvD(CursorX), UnitFormat)
                                                                    End If
                                                                Case "StructFlow"
                                                            End Select
                                                        Next
                                                    End If
                                                Else
                                                    ' update the centerline coordinates
                                                    EL5.Attributes.GetNamedItem("elevRim").Value = Format(EndElevations(CursorX), UnitFormat)        'Rim elevation
                                                    EL5.Attributes.GetNamedItem("elevSump").Value = Format(InvU(CursorX), UnitFormat)     'Invert Elevation
                                                    ' An inlet structure takes its values from the
                                                    ' upstream end of its line: rim from EndElevations,
                                                    ' sump and out invert from InvU, and Center from
                                                    ' Ycrd and ReachEndXs.
                                                    For Each EL6 In EL5.SelectNodes("*")
                                                        Select Case EL6.Name
                                                            Case "CircStruct"
                                                            Case "RectStruct"
                                                            Case "InletStruct"
                                                            Case "OutletStruct"
                                                            Case "Connection"
                                                            Case "Center"
                                                                EL6.InnerText = Format(Ycrd(CursorX), UnitFormat) & " " & Format(ReachEndXs(CursorX), UnitFormat)
                                                            Case "Invert"
                                                                Prefix = EL6.Attributes.GetNamedItem("flowDir").Value
                                                                If Prefix = "in" Then
                                                                    ' Each in invert gets InvD of the line named by its
                                                                    ' refPipe. Only lines after CursorX are searched,
                                                                    ' because ProcessXML numbers every upstream line
                                                                    ' after the line it drains into.
                                                                    For PipeIndex As Integer = CursorX + 1 To LastLineNo
                                                                        If EL6.Attributes.GetNamedItem("refPipe").Value = LId(PipeIndex) Then
                                                                            EL6.Attributes.GetNamedItem("elev").Value = Format(InvD(PipeIndex), UnitFormat)
                                                                        End If
                                                                    Next PipeIndex
                                                                Else
                                                                    EL6.Attributes.GetNamedItem("elev").Value = Format(InvU(CursorX), UnitFormat)
                                                                End If
                                                            Case "StructFlow"
                                                            Case "Feature"
                                                                ' Inlet type and location come from Inltype and
                                                                ' InlSag; an InlSag of 1 gives Sag and any other
                                                                ' value gives OnGrade.
                                                                If EL6.Attributes.GetNamedItem("code").Value = "Inlet" Then
                                                                    For Each EL7 In EL6.SelectNodes("*")
                                                                        Prefix = EL7.Attributes.GetNamedItem("label").Value
                                                                        Select Case Prefix
                                                                            Case "Type"
                                                                                EL7.Attributes.GetNamedItem("value").Value = GetInletName(Inltype(CursorX))
                                                                            Case "Location"
                                                                                Select Case InlSag(CursorX)
                                                                                    Case 1
                                                                                        EL7.Attributes.GetNamedItem("value").Value = "Sag"
                                                                                    Case Else
                                                                                        EL7.Attributes.GetNamedItem("value").Value = "OnGrade"
                                                                                End Select
                                                                        End Select
                                                                    Next EL7
                                                                End If
                                                        End Select
                                                    Next  'Inner XML loop
                                                End If
                                        End Select
                                    Next EL5
                                Case "Pipes"
                                    For Each EL5 In EL4.SelectNodes("*")
                                        Select Case EL5.Name
                                            Case "Pipe"
                                                ' Each Pipe must match a line by LId; the loop
                                                ' leaves CursorX on the match.
                                                For CursorX = 1 To LastLineNo
                                                    NextId = Nothing
                                                    If LId(CursorX) = EL5.Attributes.GetNamedItem("name").Value Then
                                                        NextId = LId(CursorX)
                                                        Exit For
                                                    End If
                                                Next
                                                ' One unmatched pipe stops the export before saving,
                                                ' so the file on disk is unchanged, although
                                                ' elements already edited stay changed in xmlDoc.
                                                If NextId = Nothing Then
                                                    Msg = "Cannot match any Line(s) to: "
                                                    Msg = Msg & EL5.Attributes.GetNamedItem("name").Value & ". Line Ids must match the LandXML Pipe names."
                                                    MsgBox(Msg, vbCritical, "Export Error")
                                                    On Error GoTo 0
                                                    Exit Sub                                'may not provide enough error trapping
                                                End If
                                                For Each EL6 In EL5.SelectNodes("*")
                                                    Select Case EL6.Name
                                                        Case "CircPipe"
                                                            ' Sizes go back to file units by multiplying by
                                                            ' XInchPerFt; for example, a rise of 1.5 with 12
                                                            ' writes 18.
                                                            EL6.Attributes.GetNamedItem("diameter").Value = Format(PRise(CursorX) * XInchPerFt, UnitFormat)
                                                            EL6.Attributes.GetNamedItem("mannings").Value = Format(ManningN(CursorX), "0.000")
                                                        Case "ElliPipe", "RectPipe"
                                                            EL6.Attributes.GetNamedItem("height").Value = Format(PRise(CursorX) * XInchPerFt, UnitFormat)
                                                            EL6.Attributes.GetNamedItem("span").Value = Format(PSpan(CursorX) * XInchPerFt, UnitFormat)
                                                            EL6.Attributes.GetNamedItem("mannings").Value = Format(ManningN(CursorX), "0.000")
                                                        Case "InletStruct"
                                                        Case "PipeFlow"
                                                            ' Hydraulic results from the program's current
                                                            ' values replace those in the file, and
                                                            ' depthCritical is written from DischargeCoeff.
                                                            EL6.Attributes.GetNamedItem("hglDown").Value = Format(HgDn(CursorX), UnitFormat)
                                                            EL6.Attributes.GetNamedItem("hglUp").Value = Format(HgUp(CursorX), UnitFormat)
                                                            EL6.Attributes.GetNamedItem("intensity").Value = Format(Inleti(CursorX), UnitFormat)
                                                            EL6.Attributes.GetNamedItem("depthCritical").Value = Format(DischargeCoeff(CursorX), UnitFormat)
                                                            EL6.Attributes.GetNamedItem("areaCatchment").Value = Format(Area(CursorX), UnitFormat)
                                                            EL6.Attributes.GetNamedItem("runoffCoeff").Value = Format(RC(CursorX), "0.00")
                                                            EL6.Attributes.GetNamedItem("timeInlet").Value = Format(InTm(CursorX), "0.00")
                                                    End Select
                                                Next EL6


                                        End Select
                                    Next EL5
                            End Select
                        Next EL4
                    Next
            End Select
        Next EL2


        ' Save errors jump to SaveError; the Exit Sub below keeps the success path from falling
        ' into it.
        On Error GoTo SaveError
        xmlDoc.Save(XMLFilePath) 'save this newly changed xml file
        MsgBox(XMLFilename & " saved successfully")
        On Error GoTo 0
        Exit Sub

SaveError:
        Msg = "An error occurred exporting this XML file."
        MsgBox(Msg, vbOKOnly Or vbCritical, "Export Error")
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Writes a new LandXML 1.1 file at XMLFilePath from the line arrays as plain text, without
    ''' using xmlDoc. Lines are split into PipeNetworks at each line whose DnsLn is 0, so each
    ''' network's lines are expected in one numbered block that starts with its outfall line. Each
    ''' network gets an outfall Struct, one Struct per line for that line's upstream structure, and
    ''' one Pipe per line.
    ''' </summary>
    Public Sub ExportNew()
        Dim FileNo As Integer
        Dim LeaveFileOpen As Boolean = True
        Dim IDname As String
        Dim NextId As String
        Dim StartLine As Integer = 0
        Dim Quote As String = ""
        Dim Prefix As String = ""

        Quote = Chr(34)

        Try
            ' FreeFile gives an unused file number, and OpenMode.Output creates or overwrites the
            ' file.
            FileNo = FreeFile()                             ' open the file
            FileOpen(FileNo, XMLFilePath, OpenMode.Output)

            Prefix = "<?xml version=" & Quote & "1.0" & Quote & "?>"
            PrintLine(FileNo, Prefix)

            ' We set the date and time for xml
            Dim EXTime As DateTime = DateTime.Now

            Prefix = "<LandXML xmlns=" & Quote & "http://www.landxml.org/schema/LandXML-1.1" & Quote & " xmlns:xsi=" & Quote & "http://www.w3.org/2001/XMLSchema-instance" & Quote & " xsi:schemaLocation=" & Quote & "http://www.landxml.org/schema/LandXML-1.1 http://www.landxml.org/schema/LandXML-1.1/LandXML-1.1.xsd" & Quote & " version=" & Quote & "1.1" & Quote & " date=" & Quote & Format(EXTime, "yyyy-MM-dd") & Quote & " time=" & Quote & Format(EXTime, "HH:mm:ss") & Quote & " readOnly=" & Quote & "false" & Quote & " language=" & Quote & "English" & Quote & ">"
            PrintLine(FileNo, Prefix)

            ' Escape turns characters such as < and & into XML entities, so the title cannot break
            ' the markup.
            Prefix = "<Project name=" & Quote & System.Security.SecurityElement.Escape(ProjTitle) & Quote & " desc=" & Quote & "Stormwater Studio" & Quote & "/>" 'Writes the Project Data
            PrintLine(FileNo, Prefix)

            Prefix = "<Units>"
            PrintLine(FileNo, Prefix)
            ' The Units element follows the unit setting, and XInchPerFt is set to match its
            ' diameterUnit so pipe sizes below are written in millimeters or inches.
            Select Case GoMetric
                Case True
                    Prefix = "<Metric linearUnit=" & Quote & "meter" & Quote & " areaUnit=" & Quote & "hectare" & Quote & " volumeUnit=" & Quote & "cubicMeter" & Quote & " temperatureUnit=" & Quote & "celsius" & Quote & " pressureUnit=" & Quote & "mmHG" & Quote & " angularUnit=" & Quote & "decimal degrees" & Quote & " directionUnit=" & Quote & "decimal degrees" & Quote & " diameterUnit=" & Quote & "millimeter" & Quote & "/>"
                    XInchPerFt = 1000
                Case Else
                    Prefix = "<Imperial linearUnit=" & Quote & "foot" & Quote & " areaUnit=" & Quote & "acre" & Quote & " volumeUnit=" & Quote & "cubicFeet" & Quote & " temperatureUnit=" & Quote & "fahrenheit" & Quote & " pressureUnit=" & Quote & "inHG" & Quote & " angularUnit=" & Quote & "decimal degrees" & Quote & " directionUnit=" & Quote & "decimal degrees" & Quote & " diameterUnit=" & Quote & "inch" & Quote & "/>"
                    XInchPerFt = 12
            End Select
            PrintLine(FileNo, Prefix)
            Prefix = "</Units>"
            PrintLine(FileNo, Prefix)

            Prefix = "<Application name=" & Quote & ProdName & Quote & " manufacturer=" & Quote & "Example Software Co" & Quote & " version=" & Quote & AppVersion & Quote & " desc=" & Quote & "build" & Quote & " manufacturerURL=" & Quote & "www.examplesoftware.example" & Quote & ">"
            PrintLine(FileNo, Prefix)

            Prefix = "</Application>"
            PrintLine(FileNo, Prefix)

            'Build the Data from the Pipenetworks 
            Prefix = "<PipeNetworks>"
            PrintLine(FileNo, Prefix)

            ' Each pass of the loop writes one PipeNetwork covering lines StartLine to
            ' ConnectingScanIndex.
            StartLine = 1
            ConnectingScanIndex = 0
            Do While True
                For ConnectingScanIndex = StartLine + 1 To LastLineNo
                    If DnsLn(ConnectingScanIndex) = Nothing And ConnectingScanIndex > StartLine Then
                        Exit For
                    End If
                Next ConnectingScanIndex
                If ConnectingScanIndex > LastLineNo Then         'in case the last pipe is a breakout and doesn't write any other files
                    ConnectingScanIndex = LastLineNo
                Else
                    ConnectingScanIndex = ConnectingScanIndex - 1
                End If
                ' Network names are built from the block's first and last line numbers, such as
                ' Line(s)_1_to_3.
                IDname = "Line(s)_" & Format(StartLine, "0") & "_to_" & Format(ConnectingScanIndex, "0")
                Prefix = "<PipeNetwork name=" & Quote & IDname & Quote & " pipeNetType=" & Quote & "storm" & Quote & ">"
                PrintLine(FileNo, Prefix)

                Prefix = "<Structs>"
                PrintLine(FileNo, Prefix)

                ' The outfall sits at the downstream end of the block's first line. Its
                ' description comes from OutFallType, and its name is Outfall plus StartLine,
                ' which refEnd uses below.
                CursorX = StartLine                              'Write the Outfall at the first Upstream end
                Select Case OutFallType(CursorX)
                    Case 0
                        Prefix = "Open Pipe"
                    Case 1
                        Prefix = "Headwall"
                    Case 2
                        Prefix = "Circ Manhole"
                    Case 3
                        Prefix = "Junction Box"
                    Case 4
                        Prefix = "Riprap Apron"
                    Case Else
                        Prefix = "Outfall"
                End Select
                IDname = "Outfall" & Format(StartLine, "0")
                ' Rim and sump come from the downstream end of the first line.
                Prefix = "<Struct desc=" & Quote & Prefix & Quote & " name=" & Quote & IDname & Quote & " elevRim=" & Quote & Format(GroundElevationDown(CursorX), UnitFormat) & Quote & " elevSump=" & Quote & Format(InvD(CursorX), UnitFormat) & Quote & ">"  'Add Invert Here
                PrintLine(FileNo, Prefix)
                Prefix = "<Center>" & Format(YcrdD(CursorX), UnitFormat) & " " & Format(ReachStartXs(CursorX), UnitFormat) & "</Center>"
                PrintLine(FileNo, Prefix)

                Prefix = "<OutletStruct/>"
                PrintLine(FileNo, Prefix)       'Could add outfall data but this is OK

                ' A line without an Id is named Pipe plus its line number, here and in every other
                ' reference, so Invert and Pipe names agree.
                If LId(CursorX) = Nothing Then NextId = "Pipe" & Format(CursorX, "0") Else NextId = System.Security.SecurityElement.Escape(LId(CursorX))
                Prefix = "<Invert refPipe=" & Quote & NextId & Quote & " elev=" & Quote & Format(InvD(CursorX), UnitFormat) & Quote & " flowDir=" & Quote & "in" & Quote & "/>"               'Write the Inverts
                PrintLine(FileNo, Prefix)

                Prefix = "</Struct>"
                PrintLine(FileNo, Prefix)

                ' One Struct is written per line, for the structure at the line's upstream end;
                ' unnamed ones become Struct plus the line number.
                For ColumnIndex = StartLine To ConnectingScanIndex
                    If InLid(ColumnIndex) = Nothing Then IDname = "Struct" & Format(ColumnIndex, "0") Else IDname = System.Security.SecurityElement.Escape(InLid(ColumnIndex))
                    Prefix = "<Struct desc=" & Quote & GetInletName(Inltype(ColumnIndex)) & Quote & " name=" & Quote & IDname & Quote & " elevRim=" & Quote & Format(EndElevations(ColumnIndex), UnitFormat) & Quote & " elevSump=" & Quote & Format(InvU(ColumnIndex), UnitFormat) & Quote & ">"
                    PrintLine(FileNo, Prefix)
                    Prefix = "<Center>" & Format(Ycrd(ColumnIndex), UnitFormat) & " " & Format(ReachEndXs(ColumnIndex), UnitFormat) & "</Center>"
                    PrintLine(FileNo, Prefix)

                    Prefix = GetStructType(ColumnIndex)
                    PrintLine(FileNo, Prefix)

                    ' An in invert is written for every later line in the block that drains into
                    ' this line, using that line's downstream invert InvD.
                    For CursorX = ColumnIndex + 1 To ConnectingScanIndex
                        If DnsLn(CursorX) = ColumnIndex Then
                            If LId(CursorX) = Nothing Then NextId = "Pipe" & Format(CursorX, "0") Else NextId = System.Security.SecurityElement.Escape(LId(CursorX))
                            Prefix = "<Invert refPipe=" & Quote & NextId & Quote & " elev=" & Quote & Format(InvD(CursorX), UnitFormat) & Quote & " flowDir=" & Quote & "in" & Quote & "/>"                                                   'Write the Inverts
                            PrintLine(FileNo, Prefix)
                        End If
                    Next
                    ' The out invert is this line's own upstream invert InvU.
                    If LId(ColumnIndex) = Nothing Then NextId = "Pipe" & Format(ColumnIndex, "0") Else NextId = System.Security.SecurityElement.Escape(LId(ColumnIndex))
                    Prefix = "<Invert refPipe=" & Quote & NextId & Quote & " elev=" & Quote & Format(InvU(ColumnIndex), UnitFormat) & Quote & " flowDir=" & Quote & "out" & Quote & "/>"
                    PrintLine(FileNo, Prefix)

                    ' localDepression divides DepInl by InchesPerFt, reversing the scaling done on
                    ' import; loss values are always written as 0.
                    Prefix = "<StructFlow lossIn=" & Quote & "0" & Quote & " lossOut=" & Quote & "0" & Quote & " hglIn=" & Quote & Format(HgJa(ColumnIndex), UnitFormat) & Quote & " hglOut=" & Quote & Format(HgJ(ColumnIndex), UnitFormat) & Quote & " localDepression=" & Quote & Format(DepInl(ColumnIndex) / InchesPerFt, "0.0000") & Quote & " slopeGutter=" & Quote & Format(InGs(ColumnIndex), UnitFormat) & Quote & " widthGutter=" & Quote & Format(InGw(ColumnIndex), UnitFormat) & Quote & "/>"
                    PrintLine(FileNo, Prefix)

                    ' Only inlet codes 1 to 7 get an Inlet Feature, which ImportXML reads back for
                    ' the type and location.
                    Select Case Inltype(ColumnIndex)
                        Case 1 To 7
                            Prefix = "<Feature code=" & Quote & "Inlet" & Quote & ">"
                            PrintLine(FileNo, Prefix)
                            Prefix = "<Property label=" & Quote & "Type" & Quote & " value=" & Quote & GetInletName(Inltype(ColumnIndex)) & Quote & "/>"
                            PrintLine(FileNo, Prefix)
                            Prefix = "<Property label=" & Quote & "Location" & Quote & " value="
                            Select Case InlSag(ColumnIndex)
                                Case 1
                                    Prefix = Prefix & Quote & "Sag" & Quote & "/>"
                                Case Else
                                    Prefix = Prefix & Quote & "OnGrade" & Quote & "/>"
                            End Select
                            PrintLine(FileNo, Prefix)
                            Prefix = "</Feature>"
                            PrintLine(FileNo, Prefix)
                    End Select

                    Prefix = "</Struct>"
                    PrintLine(FileNo, Prefix)
                Next ColumnIndex

                Prefix = "</Structs>"
                PrintLine(FileNo, Prefix)

                Prefix = "<Pipes>"
                PrintLine(FileNo, Prefix)
                'Write the Data for each pipe selected 
                For ColumnIndex = StartLine To ConnectingScanIndex
                    ' Pipe and structure names use the same fallbacks as the Struct and Invert
                    ' elements above, so refStart and refEnd point at Structs written in this
                    ' block.
                    If LId(ColumnIndex) = Nothing Then NextId = "Pipe" & Format(ColumnIndex, "0") Else NextId = System.Security.SecurityElement.Escape(LId(ColumnIndex))
                    If InLid(ColumnIndex) = Nothing Then IDname = "Struct" & Format(ColumnIndex, "0") Else IDname = System.Security.SecurityElement.Escape(InLid(ColumnIndex))
                    Prefix = "<Pipe name=" & Quote & NextId & Quote & " refStart=" & Quote & IDname & Quote

                    ' refEnd names the upstream structure of the downstream line, which is where
                    ' this pipe ends. When that name is empty, a line with DnsLn 0 ends at this
                    ' block's outfall, and any other line uses the same Struct number as in the
                    ' Structs list.
                    If InLid(DnsLn(ColumnIndex)) = Nothing Then
                        If DnsLn(ColumnIndex) = 0 Then
                            IDname = "Outfall" & Format(StartLine, "0")
                        Else
                            IDname = "Struct" & Format(DnsLn(ColumnIndex), "0")
                        End If
                    Else
                        IDname = System.Security.SecurityElement.Escape(InLid(DnsLn(ColumnIndex)))
                    End If
                    Prefix = Prefix & " refEnd=" & Quote & IDname & Quote & ">"
                    PrintLine(FileNo, Prefix)

                    ' LType selects the shape element, and sizes are multiplied back to file units
                    ' by XInchPerFt.
                    Select Case LType(ColumnIndex)
                        Case 0      'Circ pipe
                            Prefix = "<CircPipe diameter=" & Quote & Format(PRise(ColumnIndex) * XInchPerFt, UnitFormat) & Quote
                        Case 1      ' box pipe
                            Prefix = "<RectPipe height=" & Quote & Format(PRise(ColumnIndex) * XInchPerFt, UnitFormat) & Quote & " span=" & Quote & Format(PSpan(ColumnIndex) * XInchPerFt, UnitFormat) & Quote
                        Case 2      ' elli pipe
                            Prefix = "<ElliPipe height=" & Quote & Format(PRise(ColumnIndex) * XInchPerFt, UnitFormat) & Quote & " span=" & Quote & Format(PSpan(ColumnIndex) * XInchPerFt, UnitFormat) & Quote
                    End Select
                    Prefix = Prefix & " mannings=" & Quote & Format(ManningN(ColumnIndex), "0.000") & Quote
                    Prefix = Prefix & "/>"
                    PrintLine(FileNo, Prefix)

                    Prefix = "<PipeFlow flowIn=" & Quote & Format(QCh(ColumnIndex), UnitFormat) & Quote
                    Prefix = Prefix & " areaCatchment=" & Quote & Format(Area(ColumnIndex), UnitFormat) & Quote
                    ' depthCritical is written only when DischargeCoeff is positive, and timeInlet
                    ' is rounded to a whole number.
                    If DischargeCoeff(ColumnIndex) > 0 Then Prefix = Prefix & " depthCritical=" & Quote & Format(DischargeCoeff(ColumnIndex), UnitFormat) & Quote
                    Prefix = Prefix & " hglDown=" & Quote & Format(HgDn(ColumnIndex), UnitFormat) & Quote
                    Prefix = Prefix & " hglUp=" & Quote & Format(HgUp(ColumnIndex), UnitFormat) & Quote
                    Prefix = Prefix & " intensity=" & Quote & Format(Inleti(ColumnIndex), UnitFormat) & Quote
                    Prefix = Prefix & " runoffCoeff=" & Quote & Format(RC(ColumnIndex), "0.00") & Quote
                    Prefix = Prefix & " timeInlet=" & Quote & Format(InTm(ColumnIndex), "0") & Quote
                    Prefix = Prefix & "/>"
                    PrintLine(FileNo, Prefix)

                    Prefix = "</Pipe>"
                    PrintLine(FileNo, Prefix)
                Next ColumnIndex
                Prefix = "</Pipes>"
                PrintLine(FileNo, Prefix)

                Prefix = "</PipeNetwork>"
                PrintLine(FileNo, Prefix)

                ' The next network starts after this block; the loop ends once the last line has
                ' been written.
                StartLine = ConnectingScanIndex + 1      'Adjust the start of the next Pipe Network
                If StartLine > LastLineNo Then Exit Do

            Loop

            Prefix = "</PipeNetworks>"          'End the PipeNetwork
            PrintLine(FileNo, Prefix)

            Prefix = "</LandXML>"               'End the overall file
            PrintLine(FileNo, Prefix)

            FileClose(FileNo)
            MsgBox(XMLFilename & " exported successfully")

        Catch ex As Exception
            ' Shows the full exception text and closes the file; whatever was written before the
            ' failure stays in it.
            Msg = ex.ToString
            MsgBox(Msg, vbOKOnly Or vbCritical, "Export Error")
            FileClose(FileNo)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns the structure element for line X. Inlet codes 1 to 7 give InletStruct and 8 gives
    ''' Connection. Any other code, including 0 for a manhole, gives a RectStruct or CircStruct
    ''' built from the default settings DStrType, DStrLen and DStrWid rather than from per-line
    ''' sizes.
    ''' </summary>
    Function GetStructType(ByVal X As Integer) As String
        GetStructType = ""
        Select Case Inltype(X)
            Case 1 To 7
                GetStructType = "<InletStruct/>"
            Case 8
                GetStructType = "<Connection/>"
            Case Else
                Select Case DStrType
                    Case "Rect"
                        GetStructType = "<RectStruct length=" & Chr(34) & Format(DStrLen, UnitFormat) & Chr(34) & " width=" & Chr(34) & Format(DStrWid, UnitFormat) & Chr(34) & "/>"
                    Case Else
                        GetStructType = "<CircStruct diameter=" & Chr(34) & Format(DStrLen, UnitFormat) & Chr(34) & "/>"
                End Select
        End Select
        Return GetStructType
    End Function

End Module
