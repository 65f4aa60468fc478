' Turns a fraction of river length into a station, toggles two plan-drawing options, and writes
' the plan to RAS GIS and LandXML export files. SecRiverSta works from the reach arrays: ChRlc
' holds reach lengths and DnsRn holds downstream links, and a reach Z continues a chain when
' DnsRn(Z) = Z - 1. Each export runs in the same order: a save dialog picks the file, the path is
' passed on or stored in a shared field, then a save routine writes from the shared section, reach
' and TIN arrays. ShowChannelPl drives the drawing and also decides, together with
' XMLChannelIsGood, whether the LandXML file gets a channel surface; a LandXML write failure
' clears XMLChannelIsGood.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media

'Form for Channel Studio
Partial Public Class MainWindow
    Inherits Window

#Region "Declarations"

#End Region

#Region "Helpers"

#Region "Routing"

    ''' <summary>
    ''' Returns a length, not a fraction. Without tributaries it scales the length of the last chain
    ''' of reaches. With tributaries it scales the whole network length, finds the reach where that
    ''' length falls, and then removes the lengths of the chains on either side of that reach's
    ''' chain.
    ''' </summary>
    Function SecRiverSta(percentage As Single) As Single
        'This routine interpolates given a percentage, the river stationing.

        Dim considerConfluence As Boolean = True

        Dim i As Integer
        Dim TotalLn As Single, PartLn As Single
        Dim FindLn As Single
        Dim LastR As Integer
        Dim FoundZ As Integer

        SecRiverSta = 0
        i = 0

        TotalLn = 0
        PartLn = 0

        ' Example without tributaries: ChRlc = 100, 200, 300, DnsRn(1) <> 0, DnsRn(2) = 1 and
        ' DnsRn(3) = 2 give TotalLn = 100, then 300, then 600, so a percentage of 0.25 returns
        ' 150.
        Select Case Tributaries
            Case False
                For Z = 1 To TotRch
                    If DnsRn(Z) = Z - 1 Then
                        TotalLn = TotalLn + ChRlc(Z)
                    Else
                        ' A break in the chain restarts the total at this reach's length, so only
                        ' the last run of linked reaches counts.
                        TotalLn = ChRlc(Z)
                    End If
                Next Z

                FindLn = percentage * TotalLn
                SecRiverSta = FindLn

            Case True

                Dim Pctt As Single, TotChLen As Single

                TotChLen = 0
                i = 0
                Pctt = 0

                Dim J As Integer


                ' With tributaries every reach is summed, whether or not it is linked to the one
                ' before it.
                For Z = 1 To TotRch
                    TotChLen = TotChLen + ChRlc(Z)
                Next Z

                FindLn = percentage * TotChLen
                i = 0

                ' Finds the first reach whose cumulative share reaches the percentage. With
                ' lengths 100, 200, 300 and 0.5, the shares are 0.167 and then 0.5, so i = 2.
                For Z = 1 To TotRch
                    PartLn = PartLn + ChRlc(Z)

                    Pctt = PartLn / TotChLen
                    If Pctt >= percentage Then
                        i = Z
                        Exit For
                    End If
                Next Z
                LastR = 0


                ' Walks upstream from the found reach while each reach links to the one before it.
                ' J stops at the reach that starts the chain, or at 0 if no break is met.
                For J = Z To 1 Step -1
                    If DnsRn(J) <> J - 1 Then Exit For
                Next J
                LastR = J
                ' If the chain starts at reach 1, or the walk ran past it, nothing lies before the
                ' chain and the scaled length is already the station.
                If LastR <= 1 Then SecRiverSta = FindLn : Exit Function


                ' Otherwise the lengths of all reaches before the start of the found reach's chain
                ' are taken off. Then
                ' the lengths from the next break after it to the last reach are taken off too,
                ' leaving a station measured along that reach's own chain.
                For Z = LastR - 1 To 1 Step -1
                    FindLn = FindLn - ChRlc(Z)
                Next Z

                ' Walks forward from the found reach while the links continue. FoundZ becomes the
                ' first reach of the next chain, or TotRch + 1 when none follows, and in that case
                ' the loop below removes nothing.
                For Z = i + 1 To TotRch
                    If DnsRn(Z) <> Z - 1 Then Exit For
                Next Z

                ' Example: lengths 100, 200, 300, i = 2, DnsRn(2) = 0 and DnsRn(3) = 2 give LastR
                ' = 2 and FoundZ = 4. FindLn 300 loses 100 and becomes 200.
                FoundZ = Z

                For Z = FoundZ To TotRch
                    FindLn = FindLn - ChRlc(Z)
                Next Z
        End Select


        SecRiverSta = FindLn


    End Function

#End Region


#End Region

#Region "Menu Events"

#Region "Drawing Settings"

    'Show HECRAS Sections
    Private Sub ButSectionsPl_Click(sender As Object, e As RoutedEventArgs) Handles ButSectionsPl.Click
        ' Flips the section overlay and redraws the plan at once, so the view always matches the
        ' flag.
        ShowSectionPl = Not ShowSectionPl
        PlotPlanNew()
    End Sub

    'Show Channel for Z-Calc
    Private Sub ButShowChnlPl_Click(sender As Object, e As RoutedEventArgs) Handles ButShowChnlPl.Click
        ' ShowChannelPl also controls whether SaveXMLPlan writes the channel surface, so hiding
        ' the channel here leaves it out of the LandXML export.
        ShowChannelPl = Not ShowChannelPl
        PlotPlanNew()
    End Sub

#End Region

#End Region

#Region "Export (Save) Data"

#Region "RAS GIS"
    Private Sub RASGISOutDialog()

        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.DefaultExt = ".sdf"
        dlg.Filter = "RAS GIS Export File (.sdf)|*.sdf"
        ' Suggests the DXF plan name as the default, and the chosen path is not stored in any
        ' field.
        dlg.FileName = DXFPlanFilename

        Dim result As Boolean? = dlg.ShowDialog()

        ' ShowDialog returns a nullable Boolean. Cancel gives False or Nothing, and neither one
        ' equals True.
        If result = True Then
            ' Save document
            Dim filename As String = dlg.FileName
            SaveRASGIS(filename)
        End If

    End Sub

    ''' <summary>
    ''' Writes one profile and one reach in the RAS GIS text layout: a header with units and
    ''' extents, then the centerline, then one block per cross-section, then a bounding polygon. It
    ''' relies on TotRch, TotSec and the coordinate, station and water-level arrays being filled for
    ''' indices 1 to those counts.
    ''' </summary>
    Sub SaveRASGIS(filename As String)

        'Create a Text file
        'Create Header
        Dim FilNum As Integer

        Try

            ' FreeFile returns the next unused file number for the FileOpen/PrintLine/FileClose
            ' calls.
            FilNum = FreeFile()
            FileOpen(FilNum, filename, OpenMode.Output)

            PrintLine(FilNum, "# RAS GIS export file created On " & DateString)
            PrintLine(FilNum, "# by Channel Studio " & AppVersion)
            PrintLine(FilNum, "")
            PrintLine(FilNum, "BEGIN HEADER:")

            Dim unitsString As String = "METRIC"
            ' Any value other than metric is written as US customary, the same choice SaveXMLPlan
            ' makes between its Metric and Imperial elements.
            If GoMetric = False Then unitsString = "US CUSTOMARY"
            PrintLine(FilNum, SPC(2), "UNITS: " & unitsString)
            PrintLine(FilNum, SPC(2), "BEGIN SPATIAL EXTENT:")
            PrintLine(FilNum, SPC(4), "Xmin: " & Format(xMinP, UnitFormat))
            PrintLine(FilNum, SPC(4), "Ymin: " & Format(yMinP, UnitFormat))
            PrintLine(FilNum, SPC(4), "Xmax: " & Format(xMaxP, UnitFormat))
            PrintLine(FilNum, SPC(4), "Ymax: " & Format(yMaxP, UnitFormat))
            PrintLine(FilNum, SPC(2), "END SPATIAL EXTENT:")
            PrintLine(FilNum, SPC(2), "NUMBER OF PROFILES:  1")
            PrintLine(FilNum, SPC(2), "PROFILE NAMES:")
            PrintLine(FilNum, SPC(4), ProfileName)
            PrintLine(FilNum, SPC(2), "NUMBER OF REACHES:  1")
            PrintLine(FilNum, SPC(2), "NUMBER OF CROSS-SECTIONS: " & TotSec.ToString())

            PrintLine(FilNum, "END HEADER:")
            PrintLine(FilNum, "")

            PrintLine(FilNum, "BEGIN STREAM NETWORK:")

            PrintLine(FilNum, "")

            ' Point 1 is the first downstream reach coordinate and point 2 is the last reach
            ' coordinate. The reach below runs from 2 to 1, so the centerline is listed from point
            ' 2 down to point 1.
            PrintLine(FilNum, "ENDPOINT: " & XcrdRD(1).ToString & "," & YcrdRD(1).ToString & ", , 1")
            PrintLine(FilNum, "ENDPOINT: " & XcrdR(TotRch).ToString & "," & YcrdR(TotRch).ToString & ", , 2")
            PrintLine(FilNum, "REACH:")
            PrintLine(FilNum, SPC(2), "STREAM ID: Stream 1")
            PrintLine(FilNum, SPC(2), "REACH ID: Reach 1")
            PrintLine(FilNum, SPC(2), "FROM POINT:  2")
            PrintLine(FilNum, SPC(2), "TO POINT:  1")
            PrintLine(FilNum, SPC(2), "CENTERLINE:")

            ' The centerline starts at XcrdR(TotRch) and then lists every XcrdRD from TotRch down
            ' to 1, which gives TotRch + 1 vertices.
            PrintLine(FilNum, SPC(4), Format(XcrdR(TotRch), UnitFormat) & ", " & Format(YcrdR(TotRch), UnitFormat) & ", , ")
            For X = TotRch To 1 Step -1
                PrintLine(FilNum, SPC(4), Format(XcrdRD(X), UnitFormat) & ", " & Format(YcrdRD(X), UnitFormat) & ", , ")
            Next X

            PrintLine(FilNum, SPC(2), "END:")
            PrintLine(FilNum, "")
            PrintLine(FilNum, "END STREAM NETWORK:")
            PrintLine(FilNum, "")
            PrintLine(FilNum, "BEGIN CROSS-SECTIONS:")

            'C Need to write sections from bottom to top, side by side...
            For X = TotSec To 1 Step -1
                ' Sections are written from TotSec down to 1, the same order as the centerline, so
                ' each block follows the reach from its start to its end.
                PrintLine(FilNum, "")
                PrintLine(FilNum, SPC(2), "CROSS-SECTION:")
                PrintLine(FilNum, SPC(4), "STREAM ID: Stream 1")
                PrintLine(FilNum, SPC(4), "REACH ID: Reach 1")
                ' Each cut line has exactly two points, the ST end and then the SB end of the
                ' section.
                PrintLine(FilNum, SPC(4), "STATION: " & RiverSta(X).ToString)
                PrintLine(FilNum, SPC(4), "CUT LINE:")
                PrintLine(FilNum, SPC(6), Format(XcrdST(X), UnitFormat) & ", " & Format(YcrdST(X), UnitFormat))
                PrintLine(FilNum, SPC(6), Format(XcrdSB(X), UnitFormat) & ", " & Format(YcrdSB(X), UnitFormat))

                ' Section 1 is written last and gets no reach lengths, because no section follows
                ' it downstream.
                If X > 1 Then
                    PrintLine(FilNum, SPC(4), "REACH LENGTHS: " & RlLOB(X).ToString & ", " & RlCh(X).ToString & ", " & RlROB(X).ToString)
                End If

                'C Need to calculate the Bank stations for HECRAS
                Dim maxStat As Single, BS1 As Single, BS2 As Single

                maxStat = FindMaxSta(X)

                ' Bank positions are written as fractions of the section's greatest station, with
                ' the left bank clamped to at least 0 and the right bank to at most 1. For
                ' example, banks at 20 and 80 with a maximum of 100 give 0.2 and 0.8. When the
                ' maximum is 0 or less, the line is skipped, which also avoids dividing by zero.
                If maxStat > 0 Then
                    BS1 = BStaL(X) / maxStat
                    If BS1 < 0 Then BS1 = 0
                    BS2 = BStaR(X) / maxStat
                    If BS2 > 1 Then BS2 = 1

                    PrintLine(FilNum, SPC(4), "BANK POSITIONS: " & BS1.ToString & ", " & BS2.ToString)
                End If

                PrintLine(FilNum, SPC(4), "WATER ELEVATION: " & Format(ChHGL(X), UnitFormat))

                PrintLine(FilNum, SPC(4), "PROFILE ID: " & ProfileName)

                PrintLine(FilNum, SPC(2), "END:")
            Next X

            PrintLine(FilNum, "END CROSS-SECTIONS:")

            PrintLine(FilNum, "BEGIN BOUNDS:")

            PrintLine(FilNum, SPC(2), "PROFILE LIMITS:")
            PrintLine(FilNum, SPC(4), "PROFILE ID: " & ProfileName)
            PrintLine(FilNum, SPC(4), "POLYGON:")
            ' The polygon goes around all section ends. It starts at ST of the top section, runs
            ' down the SB ends, then back up the ST ends, stopping before the top one. For TotSec
            ' = 3 the order is ST3, SB3, SB2, SB1, ST1, ST2. Every vertex carries that section's
            ' water level as its third value.
            X = TotSec
            PrintLine(FilNum, SPC(6), Format(XcrdST(X), UnitFormat) & ", " & Format(YcrdST(X), UnitFormat) & ", " & Format(ChHGL(X), UnitFormat))
            For X = TotSec To 1 Step -1
                PrintLine(FilNum, SPC(6), Format(XcrdSB(X), UnitFormat) & ", " & Format(YcrdSB(X), UnitFormat) & ", " & Format(ChHGL(X), UnitFormat))
            Next X
            For X = 1 To TotSec - 1
                PrintLine(FilNum, SPC(6), Format(XcrdST(X), UnitFormat) & ", " & Format(YcrdST(X), UnitFormat) & ", " & Format(ChHGL(X), UnitFormat))
            Next X
            PrintLine(FilNum, SPC(2), "END:")

            PrintLine(FilNum, "END BOUNDS:")
            FileClose(FilNum)

            MessageBox.Show("RAS GIS Export Complete!", "Export Profile " & ProfileName & " Plan to RAS GIS", MessageBoxButton.OK)

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' The Finally block closes the file number on both success and error, so an exception
            ' part way through does not leave the file open.
            FileClose(FilNum)
        End Try

    End Sub
#End Region

#Region "TIN"
    ''' <summary>
    ''' Writes a LandXML 1.1 document to XMLPlanPath, which XMLPlanOutDialog must set first. It can
    ''' hold up to two TIN surfaces: the channel, built from Vertex and Triangle, and the water
    ''' surface, built from TINSurfaceWS, which is written only when the results are current.
    ''' </summary>
    Private Sub SaveXMLPlan()
        Dim GoodData As Boolean = True
        Dim degrees As String = ""
        Dim strItem As String = ""
        ' Holds a single double-quote character, which wraps every attribute value built below.
        degrees = """"
        Dim spaceString As String = ""
        spaceString = " "

        'Create a LandXML file
        Try
            Using objWriter As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(XMLPlanPath, False)
                strItem = "<?xml version=" & degrees & "1.0" & degrees & "?>"
                objWriter.WriteLine(strItem)

                Dim timeDateNow As DateTime = DateTime.Now()

                strItem = "<LandXML xmlns=" & degrees &
                          "http://www.landxml.org/schema/LandXML-1.1" & degrees &
                          " xmlns:xsi=" & degrees & "http://www.w3.org/2001/XMLSchema-instance" & degrees &
                          " xsi:schemaLocation=" & degrees &
                          "http://www.landxml.org/schema/LandXML-1.1 http://www.landxml.org/schema/LandXML-1.1/LandXML-1.1.xsd" &
                          degrees & " version=" & degrees & "1.1" & degrees &
                          " date=" & degrees & Format(timeDateNow, "yyyy-MM-dd") & degrees &
                          " time=" & degrees & Format(timeDateNow, "HH:mm:ss") & degrees &
                          " readOnly=" & degrees & "false" & degrees &
                          " language=" & degrees & "English" & degrees & ">"
                objWriter.WriteLine(strItem)

                ' The project title is escaped, so characters such as & or < in it cannot break
                ' the XML.
                strItem = "<Project name=" & degrees &
                          System.Security.SecurityElement.Escape(ProjTitle) & degrees &
                          " desc=" & degrees & "Channel Studio" & degrees & "/>"
                objWriter.WriteLine(strItem)

                'Units
                '<Units>
                '    ' [element Metric] 'OR [element Imperial]'
                '    <Metric linearUnit="meter" areaUnit="hectare" volumeUnit="cubicMeter" temperatureUnit="celsius" pressureUnit="mmHG" angularUnit="decimal degrees" directionUnit="decimal degrees" diameterUnit="centimeter" />
                '    'OR'
                '    <Imperial linearUnit="foot" areaUnit="acre" volumeUnit="cubicYard" temperatureUnit="fahrenheit" pressureUnit="inHG" angularUnit="decimal degrees" directionUnit="decimal degrees" diameterUnit="inch" />
                '</Units>

                strItem = "<Units>"
                objWriter.WriteLine(strItem)

                If (GoMetric = True) Then
                    strItem = "<Metric linearUnit=" & degrees & "meter" & degrees & " areaUnit=" & degrees &
                              "hectare" & degrees & " volumeUnit=" & degrees & "cubicMeter" & degrees &
                              " temperatureUnit=" & degrees & "celsius" & degrees & " pressureUnit=" & degrees &
                              "mmHG" & degrees & " angularUnit=" & degrees & "decimal degrees" & degrees &
                              " directionUnit=" & degrees & "decimal degrees" & degrees &
                              " diameterUnit=" & degrees & "centimeter" & degrees & "/>"
                Else
                    strItem = "<Imperial linearUnit=" & degrees & "foot" & degrees & " areaUnit=" & degrees &
                              "acre" & degrees & " volumeUnit=" & degrees & "cubicFeet" & degrees &
                              " temperatureUnit=" & degrees & "fahrenheit" & degrees & " pressureUnit=" & degrees &
                              "inHG" & degrees & " angularUnit=" & degrees & "decimal degrees" & degrees &
                              " directionUnit=" & degrees & "decimal degrees" & degrees & " diameterUnit=" & degrees &
                              "inch" & degrees & "/>"

                End If
                objWriter.WriteLine(strItem)

                strItem = "</Units>"
                objWriter.WriteLine(strItem)

                'Application
                strItem = "<Application name=" & degrees & ProdName & degrees & " manufacturer=" & degrees & "VeldaTix" & degrees & " version=" & degrees & AppVersion & degrees & " desc=" & degrees & "Water Surface" & degrees & " manufacturerURL=" & degrees & "www.veldatix.com" & degrees & ">"
                objWriter.WriteLine(strItem)

                strItem = "</Application>"
                objWriter.WriteLine(strItem)

                'Surface Definition
                strItem = "<Surfaces>"
                objWriter.WriteLine(strItem)

                'Surface 1 - Channel
                If (ShowChannelPl And XMLChannelIsGood) Then

                    ' The channel surface is written only when it is shown on the plan and no
                    ' earlier export has failed.
                    strItem = "<Surface name=" & degrees & "Channel" & degrees & ">"
                    objWriter.WriteLine(strItem)

                    'surfType = 'TIN"
                    strItem = "<Definition surfType=" & degrees & "TIN" & degrees & ">"
                    objWriter.WriteLine(strItem)

                    strItem = "<Pnts>"
                    objWriter.WriteLine(strItem)

                    For X = 1 To MaxVertices
                        ' Only vertices with a positive elevation are written. Each point id is
                        ' the array index X, so the triangle indices below refer to these ids
                        ' directly.
                        If Vertex(X).z > 0 Then

                            ' LandXML lists a point as northing, easting, elevation, which is why
                            ' Y is written before X.
                            strItem = "<P id=" & degrees & CStr(X) & degrees & ">" & Vertex(X).y & spaceString & Vertex(X).x & spaceString & Vertex(X).z & "</P>"
                            objWriter.WriteLine(strItem)
                        End If
                    Next X

                    strItem = "</Pnts>"
                    objWriter.WriteLine(strItem)

                    strItem = "<Faces>"
                    objWriter.WriteLine(strItem)

                    For X = 1 To MaxTriangles
                        ' A face is written only when all three vertex indices are positive, which
                        ' skips empty triangle slots.
                        If Triangle(X).vv0 > 0 And Triangle(X).vv1 > 0 And Triangle(X).vv2 > 0 Then

                            strItem = "<F>" & Triangle(X).vv0 & spaceString & Triangle(X).vv1 & spaceString & Triangle(X).vv2 & "</F>"
                            objWriter.WriteLine(strItem)
                        End If
                    Next X

                    strItem = "</Faces>"
                    objWriter.WriteLine(strItem)

                    strItem = "</Definition>"
                    objWriter.WriteLine(strItem)
                    strItem = "</Surface>"
                    objWriter.WriteLine(strItem)
                End If

                'Surface 2 - Water Surface
                If ResultsAreCurrent = True Then

                    ' The profile name is escaped before it goes into the surface name attribute.
                    strItem = "<Surface name=" & degrees & "Water Surface - " & System.Security.SecurityElement.Escape(ProfileName) & degrees & ">"
                    objWriter.WriteLine(strItem)

                    'surfType = 'TIN"
                    strItem = "<Definition surfType=" & degrees & "TIN" & degrees & ">"
                    objWriter.WriteLine(strItem)

                    strItem = "<Pnts>"
                    objWriter.WriteLine(strItem)

                    ' Rows start at 1, so index 0 of TINSurfaceWS is never written and numRows is
                    ' also the point count.
                    Dim numRows As Integer = UBound(TINSurfaceWS, 1)
                    ' The points are treated as two rows of equal length: the first half is one
                    ' edge and the second half is the other. CInt rounds half to even, so 6 points
                    ' give 3 per row.
                    Dim numRowsHalf As Integer = CInt(numRows / 2)

                    For X = 1 To numRows
                        strItem = "<P id=" & degrees & CStr(X) & degrees & ">" & TINSurfaceWS(X).Y & spaceString &
                                  TINSurfaceWS(X).X & spaceString & TINSurfaceWS(X).Z & "</P>"
                        objWriter.WriteLine(strItem)
                    Next X

                    strItem = "</Pnts>"
                    objWriter.WriteLine(strItem)

                    strItem = "<Faces>"
                    objWriter.WriteLine(strItem)

                    'numRows = number of rows in first half of TIN, number Total Pnts
                    'Create an array of Triangles
                    For X = 1 To numRowsHalf - 1
                        ' Each step joins point X and X + 1 on the first row to the matching
                        ' points on the second row with two triangles. For 6 points and a half of
                        ' 3, the faces are (1,4,5), (1,5,2), (2,5,6) and (2,6,3).
                        strItem = "<F>" & X & spaceString & numRowsHalf + X & spaceString & numRowsHalf + X + 1 & "</F>"
                        objWriter.WriteLine(strItem)

                        strItem = "<F>" & X & spaceString & numRowsHalf + X + 1 & spaceString & X + 1 & "</F>"
                        objWriter.WriteLine(strItem)
                    Next X

                    strItem = "</Faces>"
                    objWriter.WriteLine(strItem)

                    strItem = "</Definition>"
                    objWriter.WriteLine(strItem)
                    strItem = "</Surface>"
                    objWriter.WriteLine(strItem)
                End If

                strItem = "</Surfaces>"
                objWriter.WriteLine(strItem)

                strItem = "</LandXML>"
                objWriter.WriteLine(strItem)
                ' The Using block disposes the writer as well, so this explicit Close only flushes
                ' and closes the file before the success message.
                objWriter.Close()

            End Using
            MessageBox.Show("TIN Surface Export to LandXML Complete", "Export Successful", MessageBoxButton.OK)
        Catch ex As Exception
            MsgBox(ex.Message)
            Msg = ex.ToString()
            MsgBox(Msg, MsgBoxStyle.Critical, "Export Error")
            MessageBox.Show(Msg, "Something Went Wrong", MessageBoxButton.OK)
            ' Clearing this flag leaves the channel surface out of every later LandXML export
            ' until some other code sets the flag again.
            XMLChannelIsGood = False
        End Try
    End Sub
    Private Sub XMLPlanOutDialog()

        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.DefaultExt = ".xml"
        dlg.Filter = "LandXML file (.xml)|*.xml"
        dlg.FileName = XMLPlanFilename

        Dim result As Boolean? = dlg.ShowDialog()

        If result = True Then
            ' Save document
            Dim filename As String = dlg.FileName
            ' The file name and full path must be stored before SaveXMLPlan runs, because that
            ' routine opens XMLPlanPath and takes no argument.
            XMLPlanFilename = System.IO.Path.GetFileName(dlg.FileName)
            XMLPlanPath = dlg.FileName
            SaveXMLPlan()
        End If
    End Sub
#End Region

#Region "DXF"
    Private Sub DXFPlanOutDialog()

        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.DefaultExt = ".dxf"
        dlg.Filter = "Drawing Exchange Format file (.dxf)|*.dxf"
        dlg.FileName = DXFPlanFilename

        Dim result As Boolean? = dlg.ShowDialog()

        If result = True Then
            ' Save document
            Dim filename As String = dlg.FileName
            ' Stores the chosen name as the next default and stores the full path before
            ' SaveDXFPlan is called.
            DXFPlanFilename = System.IO.Path.GetFileName(dlg.FileName)
            DXFPlanPath = dlg.FileName
            SaveDXFPlan()
        End If
    End Sub
#End Region

#End Region

End Class
