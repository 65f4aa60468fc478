' Imports a GPW project file into the window's class-level model arrays and then hands it to
' ConvertGPWtoHYS. OpenGPWFile checks the header line and accepts only the two 2007-style headers
' and the header form that carries a unit flag. After the user confirms, it reads the file
' strictly in sequence: return-period rainfall, one block per hydrograph component, one block per
' pond, IDF coefficients and a custom storm. Every value lands in shared arrays such as HydType,
' Stag and CoeffB, which must already be sized for HydComps, MaxPonds, Idf, Grows and Pts. Only
' after the whole read succeeds does it derive RoutOpt, set the title and call ConvertGPWtoHYS.
Imports System.Windows

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Reads the GPW file strictly line by line with LineInput. Each read must match the file
    ''' layout in count and order; one missing or extra read shifts every later field. A caught
    ''' exception stops the reading and leaves before the routing options and ConvertGPWtoHYS.
    ''' </summary>
    Public Sub OpenGPWFile()

        Dim f As Integer
        Dim s As String
        Dim u As Integer
        Dim Temp As String = ""
        Dim TstTxt As String = ""
        Dim ch() As String
        Dim TestD As Boolean
        Dim K As Integer
        Dim CmdTxt As String
        Dim Holder As String
        Dim HoldChr As Char
        Dim Val1 As Single
        Dim Val2 As Single
        Dim I As Integer
        Dim J As Integer
        Dim b As Boolean
        Dim IsImperial As Boolean
        Dim ModelFound As Boolean = False
        Dim t As Integer
        Dim StmH() As Single
        Dim StmP() As Single

        Dim TimeInterval As Integer
        Dim TimeCount As Integer
        Dim SaveDur As Integer = Dur
        Dim MyPath As String
        Dim MyFile As String
        Dim SourceLength As Integer

        Dim B1() As String
        Dim B2() As String
        Dim SourceFile As String
        Dim ProjName As String
        Dim UnitVal As Double = 1.0
        Dim NoBlankLines As Integer

        Dim Rt As Integer
        Dim space As Integer
        Dim Comma As Integer

        Dim MyLineCount As Integer = 0
        Dim GPWVersion As Integer
        Dim HydComps As Integer
        Dim CompLines As Integer
        Dim PondInputLines As Integer
        Dim ConnectStructInputLines As Integer
        Dim PondRouteInputLines As Integer
        Dim UGInputLines As Integer
        Dim idfname As String
        Dim idfpath As String

        Dim NoCulvLine As Integer
        Dim Response As Object

        Try

            ' FreeFile returns an unused runtime file number. Every LineInput below reads through
            ' f, and the Finally block closes it.
            f = FreeFile()
            FileOpen(f, GPWFilePath, OpenMode.Input, OpenAccess.Default, OpenShare.Default)

            ' The header is the first line. Surrounding quotes are trimmed so that Right sees the
            ' real version suffix.
            Temp = LineInput(f)
            Temp = Temp.Trim(""""c)

            ' Order matters only loosely here: a header ending in "2002b" ends in "002b", so the
            ' "2002" test does not catch it. HydComps sets the component loop to 0..HydComps. A
            ' header ending in 2007 reads 51 component blocks, and the two text-matched headers
            ' read 100.
            If Right(Temp, 4) = "2002" Then
                GPWVersion = 2002
            ElseIf Right(Temp, 5) = "2002b" Then
                GPWVersion = 2003
            ElseIf Right(Temp, 4) = "2004" Then
                GPWVersion = 2004
            ElseIf Right(Temp, 4) = "2007" Then
                GPWVersion = 2007
                HydComps = 50
                PondInputLines = 2881
                Msg = "LOAD HYDROGRAPHS VERSION 2007 GPW FILE?"
            ElseIf Temp.Contains("Hydraflow Hydrographs 2007") Then
                GPWVersion = 2007
                HydComps = 99
                PondInputLines = 2881
                Msg = "LOAD HYDROGRAPHS VERSION 2007 GPW FILE?"
            ElseIf Temp.Contains("Hydraflow Hydrographs for AutoCAD") Then
                GPWVersion = 0
                HydComps = 99
                PondInputLines = 2881
                Msg = "Load " & Temp & " .GPW File?"
            Else
                ' An unrecognised header resets the project title, save flag and GPW name before
                ' leaving, so no half-set project name remains.
                Msg = "File is not compatible"
                MessageBox.Show(Msg, "Open Hydrographs GPW File", MessageBoxButton.OK, MessageBoxImage.Error)
                FileClose(f)

                ProjTitle = ""
                INeedSaved.ProjectFile = False
                GpwFilename = ""

                Exit Sub
            End If

            ' Only versions 0 and 2007 continue. The 2002, 2003 and 2004 headers set no HydComps
            ' and fall into Case Else, which ends the import with an error dialog.
            Select Case GPWVersion

                Case 0, 2007

                    ' TstTxt keeps the version-specific question built above and becomes the
                    ' dialog title. Msg is then reused for the body text.
                    TstTxt = Msg

                    Msg = "Once imported, please review and validate ALL input data." & ControlChars.Cr & ControlChars.Cr & "Recompute hydrographs and detention pond storge and discharge."

                    Response = MessageBox.Show(Msg, TstTxt, MessageBoxButton.OKCancel, MessageBoxImage.Information)
                    ' Cancel undoes the same three settings as the rejection paths. Exit Sub still
                    ' passes through the Finally block.
                    If Response = MessageBoxResult.Cancel Then

                        FileClose(f)

                        ProjTitle = ""
                        INeedSaved.ProjectFile = False
                        GpwFilename = ""

                        Exit Sub

                    End If

                Case Else

                    Msg = "Hydraflow v" & GPWVersion.ToString & " is not compatible" & ControlChars.Cr & ControlChars.Cr & "Must be version 2007 or later"
                    MessageBox.Show(Msg, "Cannot Open Hydrographs GPW File", MessageBoxButton.OK, MessageBoxImage.Error)
                    FileClose(f)

                    ProjTitle = ""
                    INeedSaved.ProjectFile = False
                    GpwFilename = ""

                    Exit Sub

            End Select

            If GPWVersion = 0 Then
                '"Hydraflow Hydrographs for AutoCAD" [unit choice]
                Temp = LineInput(f)
                ' For the unit-flag header, the second line holds a name and a flag. A TRUE
                ' anywhere in its second field ends the import here.
                B1 = Temp.Split(CChar(","))

                TstTxt = B1(0).Replace("""", "")
                If B1(1).Contains("TRUE") Then
                    IsImperial = True
                Else
                    IsImperial = False
                End If

                If IsImperial = True Then
                    Msg = "The units of this file are in Metric."
                    Msg = Msg & ControlChars.Cr & ControlChars.Cr & "This file cannot be read by VeldaTix."
                    MessageBox.Show(Msg, "Incompatible Units", MessageBoxButton.OK, MessageBoxImage.Error)
                    FileClose(f)

                    ProjTitle = ""
                    INeedSaved.ProjectFile = False
                    GpwFilename = ""

                    Exit Sub
                End If

            End If

            Select Case GPWVersion

                Case 2002, 2003, 2004
                    Exit Sub

                Case 0, 2007

                    ' "Hydraflow Hydrographs 2007" [Version]
                    Temp = LineInput(f)
                    ' The next line supplies the precipitation file. Field 1 is the path, field 2
                    ' is the file name, and field 0 is kept only in TstTxt.
                    B1 = Temp.Split(CChar(","))

                    TstTxt = B1(0).Replace("""", "")
                    PrecipFilename = B1(2).Replace("""", "")
                    PrecipFilePath = B1(1).Replace("""", "")

                    ' IDF Curves
                    For X = 1 To Idf
                        ' Each return period has one comma line. Field 0 fills Precip rows 2 to 6,
                        ' field 1 fills row 1, field 2 fills rows 13 to 16, field 3 fills rows 17
                        ' and 18, and fields 4, 5 and 7 fill rows 19, 20 and 21. Field 6 is not
                        ' read.
                        Temp = LineInput(f)
                        ch = Temp.Split(CChar(","))

                        Precip(2, X) = CSng(Val(ch(0).Replace("""", "")))
                        Precip(3, X) = CSng(Val(ch(0).Replace("""", "")))
                        Precip(4, X) = CSng(Val(ch(0).Replace("""", "")))
                        Precip(5, X) = CSng(Val(ch(0).Replace("""", "")))
                        Precip(6, X) = CSng(Val(ch(0).Replace("""", "")))
                        Precip(1, X) = CSng(Val(ch(1).Replace("""", "")))

                        Precip(13, X) = CSng(Val(ch(2).Replace("""", "")))
                        Precip(14, X) = CSng(Val(ch(2).Replace("""", "")))
                        Precip(15, X) = CSng(Val(ch(2).Replace("""", "")))
                        Precip(16, X) = CSng(Val(ch(2).Replace("""", "")))
                        Precip(17, X) = CSng(Val(ch(3).Replace("""", "")))
                        Precip(18, X) = CSng(Val(ch(3).Replace("""", "")))
                        Precip(19, X) = CSng(Val(ch(4).Replace("""", "")))
                        Precip(20, X) = CSng(Val(ch(5).Replace("""", "")))
                        Precip(21, X) = CSng(Val(ch(7).Replace("""", "")))

                        ' ActiveP controls how many lines each component skips later, so a wrong
                        ' flag here misaligns every block after it.
                        If ch(8).Contains("TRUE") Then
                            ActiveP(X) = True
                        Else
                            ActiveP(X) = False
                        End If

                    Next

                    ' "Print the note:"

                    Temp = LineInput(f)

                    ' Two lines are consumed without being kept: a note line above and the
                    ' component count below. The loop bound comes from the header's HydComps, not
                    ' from that count.
                    ModelHasBeenModified = False

                    ' Number of components
                    Temp = LineInput(f)
                    ' Each slot starts with two lines: a skipped type line and the type name.
                    ' Empty slots consume only these two lines.
                    For X = 0 To HydComps

                        ' Component Type
                        Temp = LineInput(f)

                        Temp = LineInput(f)

                        ' Older type names are mapped to the names used in the rest of this
                        ' method. For example, "Combine" becomes "Junction", so the ComboSel block
                        ' further down is read for it.
                        HydType(X) = Temp.Replace("""", "")
                        Select Case HydType(X)
                            Case "SCS Runoff"
                                HydType(X) = "NRCS Runoff"
                            Case "Combine"
                                HydType(X) = "Junction"
                            Case "Dekalb"
                                HydType(X) = "Rational"
                            Case "Mod. Rational"
                                HydType(X) = "Mod Rational"
                            Case "Reservoir"
                                HydType(X) = "Pond Route"
                        End Select

                        ' VB string comparison treats "" as equal to Nothing, so a blank type line
                        ' skips the whole component block.
                        If HydType(X) <> Nothing Then

                            'Name, TCMethod, geometry
                            Temp = LineInput(f)

                            ch = Temp.Split(CChar(","))

                            HydName(X) = ch(0).Replace("""", "")
                            ' Quotes and spaces are trimmed, and the upper-case method codes
                            ' become mixed case. FAA is stored as User.
                            TcMethod(X) = ch(1).Trim(" "c, """"c)
                            If TcMethod(X) = "LAG" Then
                                TcMethod(X) = "Lag"
                            End If
                            If TcMethod(X) = "USER" Then
                                TcMethod(X) = "User"
                            End If
                            If TcMethod(X) = "KIRPICH" Then
                                TcMethod(X) = "Kirpich"
                            End If
                            If TcMethod(X) = "FAA" Then
                                TcMethod(X) = "User"
                            End If

                            ' Each of the three flow segments takes seven lines, so 21 in all.
                            ' These reads use CSng without Val: non-numeric text raises an
                            ' exception and lands in Catch, while the Val-wrapped reads elsewhere
                            ' turn such text into 0.
                            For Y = 1 To 3

                                ' Overland Flow values
                                SheetDescr(X, Y) = ""
                                ' The preallocated array is replaced by Split's result. The field
                                ' count therefore comes from the line itself, and indexing a field
                                ' the line lacks throws IndexOutOfRange.
                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                SheetNv(X, Y) = CSng(ch(0))
                                SheetFl(X, Y) = CSng(ch(1))

                                ' Overland Flow values
                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                SheetPrecip(X, Y) = CSng(ch(0))
                                SheetSlope(X, Y) = CSng(ch(1))

                                ' Shallow Channel flow
                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                ShallowFl(X, Y) = CSng(ch(0))
                                ShallowSlope(X, Y) = CSng(ch(1))
                                Temp = LineInput(f)
                                ShallowSurface(X, Y) = Temp.Replace("""", "")

                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                ChannelArea(X, Y) = CSng(ch(0))
                                ChannelWp(X, Y) = CSng(ch(1))

                                ' Channel Flow
                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                ChannelSlope(X, Y) = CSng(ch(0))
                                ChannelNv(X, Y) = CSng(ch(1))

                                ChannelFl(X, Y) = CSng(LineInput(f))

                            Next

                            ' Watershed values
                            ch = New String(3) {}
                            ' The watershed line gives AR, BS, Hyl and CN from fields 0 to 3.
                            ' Field 3 is also copied into ReachNv.
                            Temp = LineInput(f)
                            ch = Temp.Split(CChar(","))
                            AR(X) = CSng(Val(ch(0)))
                            BS(X) = CSng(Val(ch(1)))
                            Hyl(X) = CSng(Val(ch(2)))
                            CN(X) = CSng(Val(ch(3)))
                            ReachNv(X) = CSng(Val(ch(3)))

                            ' MaxComposite pairs follow, one line for area and one for CN, and
                            ' each description is blanked.
                            For Y = 1 To MaxComposite
                                CompDesc(X, Y) = ""
                                CompA(X, Y) = CSng(LineInput(f))
                                CompCN(X, Y) = CSng(LineInput(f))
                            Next

                            'Duration	frequency	Cz	Tc	Time to Peak	ActiveStorm?
                            B1 = New String(3) {}
                            ' Dur is class-level, so each non-empty component overwrites it. The
                            ' last one read stays.
                            Temp = LineInput(f)
                            ch = Temp.Split(CChar(","))
                            Dur = CInt(Val(ch(0)))
                            Tc(X) = CSng(Val(ch(2)))

                            ' All storm flags are cleared first, so exactly one flag is set below
                            ' whenever its index is within NoStorms.
                            For Y = 1 To NoStorms
                                ActiveStorm(Y) = False
                            Next

                            CmdTxt = ch(1).Trim(" "c, """"c)

                            ' The distribution name maps to a storm index. For example, "Type III"
                            ' gives 6, and any unlisted name gives 4, the same as "Type II".
                            Select Case CmdTxt
                                Case "SCS 6-Hr"
                                    ActiveStorm(1) = True
                                Case "Type I"
                                    ActiveStorm(2) = True
                                Case "Type IA"
                                    ActiveStorm(3) = True
                                Case "Type II"
                                    ActiveStorm(4) = True
                                Case "Type II FL"
                                    ActiveStorm(5) = True
                                Case "Type III"
                                    ActiveStorm(6) = True
                                Case "Synthetic"
                                    ' The Synthetic duration is banded by its upper bound. For
                                    ' example, 2.5 is above 2.0 and not above 3.0, so it sets
                                    ' index 9. Values above 24 set index 12.
                                    Select Case Val(ch(3))
                                        Case Is <= 1.0
                                            ActiveStorm(7) = True
                                        Case Is <= 2.0
                                            ActiveStorm(8) = True
                                        Case Is <= 3.0
                                            ActiveStorm(9) = True
                                        Case Is <= 6.0
                                            ActiveStorm(10) = True
                                        Case Is <= 12.0
                                            ActiveStorm(11) = True
                                        Case Is <= 24.0
                                            ActiveStorm(12) = True
                                        Case Else
                                            ActiveStorm(12) = True
                                    End Select
                                Case "Huff-1st"
                                    ' Here the bands stop at 6, so a value of 4.0 sets 16 and a
                                    ' value of 0.5 sets 13.
                                    Select Case Val(ch(3))
                                        Case Is <= 1.0
                                            ActiveStorm(13) = True
                                        Case Is <= 2.0
                                            ActiveStorm(14) = True
                                        Case Is <= 3.0
                                            ActiveStorm(15) = True
                                        Case Is <= 6.0
                                            ActiveStorm(16) = True
                                        Case Else
                                            ActiveStorm(16) = True
                                    End Select
                                Case "Huff-2nd"
                                    ' There is a single split at 8: a value of 8 sets 17 and a
                                    ' value of 12 sets 18.
                                    Select Case Val(ch(3))
                                        Case Is <= 8.0
                                            ActiveStorm(17) = True
                                        Case Else
                                            ActiveStorm(18) = True
                                    End Select
                                Case "Huff-3rd"
                                    ActiveStorm(19) = True
                                Case "Huff-4th"
                                    ActiveStorm(20) = True
                                ' "Huff-Indy" and "Huff-4th" both land on index 20.
                                Case "Huff-Indy"
                                    ActiveStorm(20) = True
                                Case "Custom"
                                    ActiveStorm(21) = True
                                Case Else
                                    ActiveStorm(4) = True
                            End Select

                            ' StormIndex becomes the first set flag. With "Type IA" that is 3. It
                            ' stays 1 only if no flag at or below NoStorms was set.
                            StormIndex = 1

                            For J = 1 To NoStorms

                                If ActiveStorm(J) = True Then
                                    StormIndex = J
                                    Exit For

                                End If

                            Next J

                            ' NRCS Runoff
                            ch = New String(2) {}
                            ' Which field holds the inflow depends on type. Reach and Pond Route
                            ' take field 1, and the diversions take field 0. CInt on that text
                            ' throws if it is not numeric.
                            Temp = LineInput(f)
                            ch = Temp.Split(CChar(","))

                            Select Case HydType(X)
                                Case "NRCS Runoff", "Rational", "Mod Rational", "Manual", "Junction"

                                    InflowA(X) = 0        ' no default reach or diversion
                                    InflowB(X) = 0        ' only one assigned pond route

                                Case "Reach"
                                    InflowA(X) = CInt(ch(1).Trim(" "c, """"c))
                                    InflowB(X) = 0        ' only one assigned pond route

                                Case "Pond Route"
                                    ' Pond Route sets only InflowA, so InflowB keeps whatever
                                    ' value the array already held for this slot.
                                    InflowA(X) = CInt(ch(1).Trim(" "c, """"c))

                                Case "Diversion1"

                                    InflowA(X) = CInt(ch(0).Trim(" "c, """"c))
                                    InflowB(X) = 0        ' only one assigned pond route
                                Case "Diversion2"

                                    InflowA(X) = CInt(ch(0).Trim(" "c, """"c))
                                    InflowB(X) = 0        ' only one assigned pond route

                            End Select

                            'Lag	Cv	Reachmethod
                            ch = New String(1) {}
                            Temp = LineInput(f)
                            ch = Temp.Split(CChar(","))

                            Lag(X) = CSng(Val(ch(0).Trim(" "c, """"c)))
                            Cv(X) = CSng(Val(ch(1).Trim(" "c, """"c)))
                            ' ReachMethod is fixed for every component regardless of the file's
                            ' contents.
                            ReachMethod(X) = "Modified Att-Kin"

                            'Diversion Struct.
                            'Loss coef.	Type	X-kin	M-kin
                            ch = New String(3) {}
                            Temp = LineInput(f)
                            ch = Temp.Split(CChar(","))
                            Cl(X) = CSng(Val(ch(0).Trim(" "c, """"c)))
                            ' Only quotes are trimmed here, so leading spaces stay in ReachType.
                            ' The one spacing variant is normalised to the form used elsewhere.
                            ReachType(X) = ch(1).Trim(""""c)
                            If ReachType(X) = "Known x / m" Then
                                ReachType(X) = "Known x/m"
                            End If
                            ReachX(X) = CSng(Val(ch(2).Trim(" "c, """"c)))
                            ReachM(X) = CSng(Val(ch(3).Trim(" "c, """"c)))

                            'Loss coef.	Yield	Peak runoff
                            ch = New String(2) {}
                            Temp = LineInput(f)
                            ch = Temp.Split(CChar(","))
                            ALF(X) = CSng(Val(ch(0).Trim(" "c, """"c)))
                            RLF(X) = CSng(Val(ch(1).Trim(" "c, """"c)))

                            ' Three lines are read per return period for all Idf periods, whether
                            ' or not ActiveP is set.
                            For J = 1 To Idf

                                'Time of concentration	Internal storage	Peak discharge
                                MRQT(X, J) = CSng(LineInput(f))
                                MRSDF(X, J) = CSng(LineInput(f))
                                MRStor(X, J) = CSng(LineInput(f))

                            Next

                            'Return period	Divert method
                            ch = New String(1) {}
                            Temp = LineInput(f)
                            ch = Temp.Split(CChar(","))
                            Rn(X) = CInt(Val(ch(0).Trim(" "c, """"c)))
                            DivertMethod(X) = CInt(Val(ch(1).Trim(" "c, """"c)))

                            ' Five single-value lines follow in this exact order. CInt rounds
                            ' StartElev, so 0.4 becomes 0 and later yields RoutOpt 0, while 2.5
                            ' becomes 2 and 3.5 becomes 4 under banker's rounding.
                            DivertQ(X) = CSng(LineInput(f))
                            DivertRatio(X) = CSng(LineInput(f))
                            DivertVol(X) = CSng(LineInput(f))
                            DivertStruct(X) = CInt(LineInput(f))
                            StartElev(X) = CInt(LineInput(f))     ' CS "Start" for pond routes

                            'X coord	Y coord
                            ch = New String(1) {}
                            ' The coordinates use Val, so a blank or text field gives 0 rather
                            ' than an exception.
                            Temp = LineInput(f)
                            ch = Temp.Split(CChar(","))
                            XCoord(X) = CSng(Val(ch(0).Trim(" "c, """"c)))
                            YCoord(X) = CSng(Val(ch(1).Trim(" "c, """"c)))

                            ' A junction reads HydComps + 1 flag lines. ComboSel(X, J) marks
                            ' whether component J feeds this junction.
                            If HydType(X) = "Junction" Or HydType(X) = "Combine" Then
                                For J = 0 To HydComps
                                    Temp = LineInput(f)
                                    If Temp.Contains("TRUE") Then
                                        ComboSel(X, J) = True
                                    Else
                                        ComboSel(X, J) = False
                                    End If
                                Next
                            End If

                            ' Each active return period carries a block that is skipped entirely:
                            ' 12 lines plus PondInputLines + 1. With 2881 that is 2894 lines, and
                            ' three active periods skip 8682.
                            For J = 1 To Idf
                                If ActiveP(J) Then
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    Temp = LineInput(f)
                                    For K = 0 To PondInputLines
                                        Temp = LineInput(f)
                                    Next
                                End If
                            Next

                            Temp = LineInput(f)
                            If Temp.Contains("TRUE") Then
                                PondConnect(X) = True
                            Else
                                PondConnect(X) = False
                            End If

                            ' A connected pond adds LowerRn, then 3 + 2882 = 2885 skipped lines
                            ' per active period, kept by nothing.
                            If PondConnect(X) Then

                                LowerRn(X) = CInt(LineInput(f))

                                For J = 1 To Idf
                                    If ActiveP(J) Then
                                        Temp = LineInput(f)
                                        Temp = LineInput(f)
                                        Temp = LineInput(f)
                                        'Storage Basin	Q start del-t
                                        'Tag name
                                        For K = 0 To PondInputLines
                                            Temp = LineInput(f)
                                        Next
                                    End If
                                Next
                            End If

                        End If

                    Next

                    ' Ponds from Storage Utility
                    Temp = LineInput(f)
                    ' Two lines before the pond list are consumed to keep the position.
                    Temp = LineInput(f)

                    ' Ponds run 0..MaxPonds. An empty name consumes one line and leaves that
                    ' slot's other arrays untouched.
                    For Y = 0 To MaxPonds
                        Temp = LineInput(f)
                        Rv(Y) = Temp.Trim(""""c)

                        If Rv(Y) <> "" Then
                            Tail(Y) = CSng(LineInput(f))

                            ch = New String(1) {}
                            Temp = LineInput(f)
                            ch = Temp.Split(CChar(","))
                            ExfilRate(Y) = CSng(Val(ch(0).Trim(" "c, """"c)))
                            If ch(1).Contains("TRUE") Then
                                ExfilContour(Y) = True
                            Else
                                ExfilContour(Y) = False
                            End If

                            Temp = LineInput(f)
                            If Temp.Contains("TRUE") Then
                                ExtractExfilOutflow(Y) = True
                            Else
                                ExtractExfilOutflow(Y) = False
                            End If

                            ' Four storage-type flags follow, each on its own line followed by two
                            ' skipped lines, so 12 lines in all.
                            For X = 0 To 3
                                Temp = LineInput(f)
                                If Temp.Contains("TRUE") Then
                                    StorageType(X, Y) = True
                                Else
                                    StorageType(X, Y) = False
                                End If
                                Temp = LineInput(f)
                                Temp = LineInput(f)
                            Next

                            ' The underground and bottom-storage values are single-value lines in
                            ' a fixed order. Swapping any two reads would put each value into the
                            ' wrong field without raising an error, as long as both are numeric.
                            UGInv(Y) = CSng(LineInput(f))
                            UGRise(Y) = CSng(LineInput(f))
                            Temp = LineInput(f)
                            UGShape(Y) = Temp.Trim(""""c)
                            UGSpan(Y) = CSng(LineInput(f))
                            UGLength(Y) = CSng(LineInput(f))
                            Nb(Y) = CSng(LineInput(f))
                            UGSlope(Y) = CSng(LineInput(f))
                            Temp = LineInput(f)
                            If Temp.Contains("TRUE") Then
                                Header(Y) = True
                            Else
                                Header(Y) = False
                            End If
                            UGVoids(Y) = CSng(LineInput(f))
                            UGRows(Y) = CInt(LineInput(f))
                            Temp = LineInput(f)
                            If Temp.Contains("TRUE") Then
                                UGEncasement(Y) = True
                            Else
                                UGEncasement(Y) = False
                            End If
                            UGEncElev(Y) = CSng(LineInput(f))
                            UGEncWidth(Y) = CSng(LineInput(f))
                            UGEncHt(Y) = CSng(LineInput(f))
                            BtmBtmElev(Y) = CSng(LineInput(f))
                            BtmLength(Y) = CSng(LineInput(f))
                            BtmWidth(Y) = CSng(LineInput(f))
                            BtmSS(Y) = CSng(LineInput(f))
                            BtmDepth(Y) = CSng(LineInput(f))
                            BtmVoids(Y) = CSng(LineInput(f))
                            BtmRows(Y) = CInt(LineInput(f))
                            CBtmElev(Y) = CSng(LineInput(f))
                            CVoids(Y) = CSng(LineInput(f))
                            Temp = LineInput(f)
                            CVolumeBy(Y) = Temp.Trim(""""c)

                            CRows(Y) = CInt(LineInput(f))
                            MBtmElev(Y) = CSng(LineInput(f))
                            MRows(Y) = CInt(LineInput(f))

                            ' Grows + 1 lines fill Cta for this pond.
                            For I = 0 To Grows
                                Cta(I, Y) = CSng(LineInput(f))
                            Next

                            ' There are 201 stage rows of two lines each, 402 lines in all. Stag
                            ' and Ele come from the first line, and Inst and Acst from the second.
                            For X = 0 To 200 'Storage, Ele, Inst, Acst 
                                ch = New String(3) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                Stag(X, Y) = CSng(Val(ch(0).Trim(" "c, """"c)))
                                Ele(X, Y) = CSng(Val(ch(1).Trim(" "c, """"c)))

                                ch = New String(2) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                Inst(X, Y) = CSng(Val(ch(0).Trim(" "c, """"c)))
                                Acst(X, Y) = CSng(Val(ch(1).Trim(" "c, """"c)))
                            Next

                            ' A separator line is consumed before the outlet structures.
                            Temp = LineInput(f)

                            ' Four outlet structures are read. Each takes nine data lines plus 201
                            ' skipped lines, 210 in all, so 840 per pond.
                            I = 1
                            Do
                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                CSR(I, Y) = CSng(Val(ch(0).Trim(" "c, """"c)))
                                CSS(I, Y) = CSng(Val(ch(1).Trim(" "c, """"c)))
                                ' Unequal rise and span mark a non-circular shape. Rise 24 and
                                ' span 36 give 1, while 18 and 18 give 0.
                                If CSR(I, Y) <> CSS(I, Y) Then
                                    CulvShape(I, Y) = 1
                                Else
                                    CulvShape(I, Y) = 0
                                End If

                                ' Structure 1 is labelled Culvert and structures 2 to 4 Orifice,
                                ' but only when both dimensions are positive. Otherwise CulvType
                                ' keeps its earlier value.
                                If CSR(1, Y) > 0.0 And CSS(1, Y) > 0.0 Then
                                    CulvType(1, Y) = "Culvert"
                                End If

                                If I > 1 And CSR(I, Y) > 0.0 And CSS(I, Y) > 0.0 Then
                                    CulvType(I, Y) = "Orifice"
                                End If

                                ch = New String(2) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                CSN(I, Y) = CSng(Val(ch(0).Trim(" "c, """"c)))
                                CSI(I, Y) = CSng(Val(ch(1).Trim(" "c, """"c)))
                                CSC(I, Y) = CSng(Val(ch(2).Trim(" "c, """"c)))

                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                NV(I, Y) = CSng(Val(ch(0).Trim(" "c, """"c)))
                                SINV(I, Y) = CSng(Val(ch(1).Trim(" "c, """"c)))

                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                RL(I, Y) = CSng(Val(ch(0).Trim(" "c, """"c)))
                                ' The second field of this line carries the TRUE flag that sets
                                ' CSM.
                                Temp = ch(1)
                                If Temp.Contains("TRUE") Then
                                    CSM(I, Y) = True
                                Else
                                    CSM(I, Y) = False
                                End If

                                Temp = LineInput(f)
                                If Temp.Contains("TRUE") Then
                                    ActiveCulv(I, Y) = True
                                Else
                                    ActiveCulv(I, Y) = False
                                End If

                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                WSL(I, Y) = CSng(Val(ch(0).Trim(" "c, """"c)))
                                WSC(I, Y) = CSng(Val(ch(1).Trim(" "c, """"c)))

                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                WSEL(I, Y) = CSng(Val(ch(0).Trim(" "c, """"c)))
                                Temp = ch(1)
                                If Temp.Contains("TRUE") Then
                                    WSM(I, Y) = True
                                Else
                                    WSM(I, Y) = False
                                End If

                                Temp = LineInput(f)
                                ' Weir type names are normalised. The placeholder text becomes
                                ' blank, and a Riser sets the pond's RiserShape to Box.
                                WType(I, Y) = Temp.Trim(""""c)
                                If WType(I, Y) = "Choose..." Then
                                    WType(I, Y) = ""
                                End If
                                If WType(I, Y) = "Broad crested" Then
                                    WType(I, Y) = "Broad Crested"
                                End If
                                If WType(I, Y) = "Riser" Then
                                    RiserShape(Y) = "Box"
                                End If

                                Temp = LineInput(f)
                                If Temp.Contains("TRUE") Then
                                    ActiveWeir(I, Y) = True
                                Else
                                    ActiveWeir(I, Y) = False
                                End If

                                For X = 0 To 200
                                    Temp = LineInput(f)
                                Next

                                I = I + 1

                            Loop While I <= 4

                            ' This check runs after all four structures are read. If structure 1
                            ' is a Riser and storage type 2 is set, that weir's type, length and
                            ' elevation are cleared.
                            If WType(1, Y) = "Riser" And StorageType(2, Y) Then
                                WType(1, Y) = ""
                                WSL(1, Y) = 0.0
                                WSEL(1, Y) = 0.0
                            End If

                            ' Of 201 comma lines, only field 1 is kept as KnownQ.
                            For X = 0 To 200
                                ch = New String(1) {}
                                Temp = LineInput(f)
                                ch = Temp.Split(CChar(","))
                                KnownQ(X, Y) = CSng(Val(ch(1)))
                            Next

                        End If

                    Next Y

                    ' IDF curves file
                    ch = New String(2) {}
                    Temp = LineInput(f)
                    ch = Temp.Split(CChar(","))

                    ' Field 1 is the IDF file path and field 2 is its file name. Field 0 is
                    ' ignored.
                    IDFFilePath = ch(1).Trim(" "c, """"c)
                    IdfFilename = ch(2).Trim(" "c, """"c)

                    ' "IDF curve equation" 
                    Temp = LineInput(f)

                    ' IDF1,Back
                    Temp = LineInput(f)
                    IdfType = Temp.Trim(""""c)
                    ' The IDF type text picks a method code. Any unrecognised type falls back to
                    ' 1, the same as FHA.
                    Select Case IdfType
                        Case "FHA"
                            IDFDevMethod = 1
                        Case "Poly"
                            IDFDevMethod = 5
                        Case Else
                            IDFDevMethod = 1
                    End Select
                    IDFChartTitle = "IDF Curves Imported from GPW File"

                    'IDF1,	Factor for return period
                    For X = 1 To Idf
                        ' All return-period factors reset to 1.0, since the file supplies none.
                        Cf(X) = 1.0
                    Next

                    ch = New String(7) {}
                    ' Each coefficient line holds one value per return period. Field X-1 fills
                    ' index X, so the third field becomes CoeffB(3). A line with fewer than Idf
                    ' fields throws.
                    Temp = LineInput(f)
                    ch = Temp.Split(CChar(","))
                    For X = 1 To Idf
                        CoeffB(X) = CSng(Val(ch(X - 1)))
                    Next

                    'IDF1,b
                    ch = New String(7) {}
                    Temp = LineInput(f)
                    ch = Temp.Split(CChar(","))
                    For X = 1 To Idf
                        CoeffD(X) = CSng(Val(ch(X - 1)))
                    Next

                    'IDF1,	c
                    ch = New String(7) {}
                    Temp = LineInput(f)
                    ch = Temp.Split(CChar(","))
                    For X = 1 To Idf
                        CoeffE(X) = CSng(Val(ch(X - 1)))
                    Next

                    'IDF1,e
                    ch = New String(7) {}
                    Temp = LineInput(f)
                    ch = Temp.Split(CChar(","))
                    For X = 1 To Idf
                        CoeffF(X) = CSng(Val(ch(X - 1)))
                    Next

                    For X = 1 To Idf
                        ' One line per return period gives the 5, 15, 30 and 60 values from fields
                        ' 0 to 3.
                        Temp = LineInput(f)

                        ch = Temp.Split(CChar(","))
                        Min5(X) = CSng(Val(ch(0)))
                        Min15(X) = CSng(Val(ch(1)))
                        Min30(X) = CSng(Val(ch(2)))
                        Min60(X) = CSng(Val(ch(3)))
                    Next

                    ' The search looks for the first custom-storm slot from 21 to 30. Without a
                    ' match the loop leaves Y at 31, which the cap below lowers to NoStorms.
                    For Y = 21 To 30
                        If DistName(Y).StartsWith("My Custom Storm") Then
                            Exit For
                        End If
                    Next
                    If Y > NoStorms Then
                        Y = NoStorms
                    End If

                    ' Begin Custom Storms
                    '# points
                    ch = New String(2) {}
                    ' The point-count line is consumed only to keep the position. Pts, not this
                    ' line, decides how many points are read.
                    Temp = LineInput(f)
                    ch = Temp.Split(CChar(","))

                    'Time interval	. Required once for the entirce STORMS not hydrographs.
                    StmTI(Y) = CInt(Val(LineInput(f)))
                    ' A time interval of 0 or less reads no points and leaves DistName unchanged.
                    ' The point lines are then not consumed, which is harmless only because this
                    ' is the file's last block.
                    If StmTI(Y) > 0 Then
                        DistName(Y) = "Custom Storm"

                        ' Pt holds cumulative values. StmDur is rewritten at every X where Pt
                        ' reaches 1.0, so the last such X decides it. With StmTI 6 and that X at
                        ' 40, the result is 6*40/60 = 4.0.
                        For X = 1 To Pts
                            Temp = LineInput(f)
                            Pt(Y, X, 0) = CSng(Val(Temp))
                            If Pt(Y, X, 0) >= 1.0 Then
                                StmDur(Y) = CSng((StmTI(Y) * X) / 60.0)
                            End If
                            ' Pr is the step increment, so 0.30 followed by 0.45 gives 0.15. At X
                            ' = 1 it subtracts the index-0 entry, which is not written here.
                            Pr(Y, X, 0) = Pt(Y, X, 0) - Pt(Y, X - 1, 0)

                        Next
                    End If 'StmTI(Y) > 0

            End Select

        Catch ex As Exception

            ' Values read before the error stay in place, but nothing below runs on them.
            MsgBox(ex.Message)
            ' On any exception, both name fields are cleared and the method leaves before RoutOpt
            ' and ConvertGPWtoHYS.
            ProjTitle = ""
            HysFilename = ""
            Exit Sub

        Finally

            ' Finally runs on every exit from Try, including the early Exit Sub branches that had
            ' already called FileClose.
            FileClose(f)

        End Try

        ' Routing option per component: a Pond Route with PondConnect gets 1; one with
        ' StartElev above 0 gets 2; everything else gets 0. Index 0 is not set by this loop.
        For X = 1 To MaxHyd
            ' The loop runs to MaxHyd, while reading stopped at HydComps. Slots above HydComps are
            ' judged on whatever HydType, PondConnect and StartElev they held before this import.
            If HydType(X) = "Pond Route" Then
                If PondConnect(X) Then
                    RoutOpt(X) = 1
                ElseIf StartElev(X) > 0 Then
                    RoutOpt(X) = 2
                Else
                    RoutOpt(X) = 0
                End If
            Else
                RoutOpt(X) = 0
            End If
        Next

        INeedSaved.ProjectFile = False
        ' The HYS name and project title both take the GPW name without its extension, so
        ' "Site.gpw" gives "Site".
        HysFilename = System.IO.Path.GetFileNameWithoutExtension(GpwFilename)
        ProjTitle = HysFilename
        ' The conversion runs only after a complete read and after RoutOpt is set, so it sees
        ' every array filled above.
        ConvertGPWtoHYS()

    End Sub
End Class
