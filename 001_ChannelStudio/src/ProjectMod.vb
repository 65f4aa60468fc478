Imports System.IO
Imports System.Net

''' <summary>
''' The start of a project (arrays and start values, units, the centroid table), help and the
''' licence activation. None of it touches a window, so it runs without WPF.
''' </summary>
Module ProjectMod

    'The licence server. It is a placeholder: no activation can pass until it names the real one.
    Const LicenseAddress As String = "https://www.vendor.example/edd-sl"

    ''' <summary>
    ''' Clears the model (reaches, sections, structures, flows, results, labels and backgrounds)
    ''' and sets the start values. Each ReDim zeroes its array, so calling it again starts a new
    ''' project.
    ''' </summary>
    Public Sub StartUp()
        ' Builds the displayed version from the running assembly's four-part version number,
        ' prefixed with "v ".
        AppVersion = "v " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
        ' Unit labels and factors depend on GoMetric, so it must already hold the chosen system
        ' when a new project starts.
        InitializeUnits()
        LoadCentroid()

        ' Zero counts mean loops over reaches, sections and labels run no times until new items
        ' are added.
        TotRch = 0 : RchNo = 0 : TotSec = 0 : SecNo = 0
        LbIndex = 0 : LabelNo = 0 : SelectedLabelNo = 0
        ' ReDim without Preserve discards earlier contents and zeroes the array; each reach array
        ' holds indices 0 to MaxRch.
        ReDim ReachId(MaxRch), DnsRn(MaxRch)
        ReDim XcrdR(MaxRch), YcrdR(MaxRch), XcrdRD(MaxRch), YcrdRD(MaxRch), XCrdRPI(MaxRch), YCrdRPI(MaxRch)
        ReDim BearingR(MaxRch), BearingRPt(MaxRch), AngR(MaxRch), AngRPt(MaxRch), Rlc(MaxRch), ChRlc(MaxRch)

        ' The middle dimension of StaEl runs 0 to 1, giving two values for each point of each
        ' section.
        ReDim SectionType(MaxSec), SecId(MaxSec), RiverSta(MaxSec), StaEl(MaxSecPts, 1, MaxSec), ChType(MaxSec)
        ReDim XcrdST(MaxSec), YcrdST(MaxSec), XcrdSCL(MaxSec), YcrdSCL(MaxSec), XcrdSB(MaxSec), YcrdSB(MaxSec)
        ReDim XcrdSC(MaxSec), YcrdSC(MaxSec), XcrdSLOB(MaxSec), YcrdSLOB(MaxSec), XcrdSROB(MaxSec), YcrdSROB(MaxSec)
        ReDim ChBWidth(MaxSec), SideSlopeL(MaxSec), SideSlopeR(MaxSec), ChDepth(MaxSec), ChInvEl(MaxSec), CLSta(MaxSec)
        ReDim NvCh(MaxSec), NvLOB(MaxSec), NvROB(MaxSec), RlCh(MaxSec), RlLOB(MaxSec), RlROB(MaxSec)
        ReDim BStaL(MaxSec), BStaR(MaxSec), CContr(MaxSec), CExp(MaxSec)
        ' StaInEffL and StaInEffR keep two values per section, at first index 0 and 1.
        ReDim StaInEffL(1, MaxSec), StaInEffR(1, MaxSec), InEffLB(MaxSec), InEffRB(MaxSec)

        ReDim BrWid(MaxSec), HCrdEl(MaxSec), LCrdEl(MaxSec), StaAbL(MaxSec), StaAbR(MaxSec), AbutSl(MaxSec)
        ReDim PierStaWid(MaxPiers, 1, MaxSec), ScourD50(MaxSec), ScourPierShp(MaxSec), ScourAbutShp(MaxSec)
        ReDim InvD(MaxSec), InvU(MaxSec), SLInv(MaxSec), PRise(MaxSec), PSpan(MaxSec), CLStaCulv(MaxSec)
        ReDim CuShape(MaxSec), Nb(MaxSec), CulvMat(MaxSec), InlEdge(MaxSec), CrestLen(MaxSec)

        ' ChFlow's first index 1 to 3 holds the three flows per section that
        ' MenuInterpolateSec_Click averages; index 0 is not read there.
        ReDim ChFlow(3, MaxSec), KnownEl(3), ProfName(3)
        StartHG = ""
        KnownElev = 0
        FrSlMethod = 0
        ReDim ChHGL(MaxSec), ChEGL(MaxSec), QTot(MaxSec), QCh(MaxSec), QLOB(MaxSec), QROB(MaxSec), QOT(MaxSec), QBrCu(MaxSec)
        ReDim ArCh(MaxSec), ArLOB(MaxSec), ArROB(MaxSec), VelCh(MaxSec), VelLOB(MaxSec), VelROB(MaxSec)
        ReDim WpCh(MaxSec), WpLOB(MaxSec), WpROB(MaxSec), TopWid(MaxSec), TotConvey(MaxSec), Alpha(MaxSec), Shear(MaxSec)
        ReDim CentroidX(MaxSec), CentroidY(MaxSec), CentroidLOBX(MaxSec), CentroidLOBY(MaxSec), CentroidROBX(MaxSec), CentroidROBY(MaxSec)
        ReDim AutoRlLOB(MaxSec), AutoRlROB(MaxSec)
        ReDim HgDn(MaxSec), HgUp(MaxSec), HgJ(MaxSec), HgJ1(MaxSec), HgJ2(MaxSec), HvDn(MaxSec), HvUp(MaxSec), HvJ1(MaxSec), HvJ2(MaxSec)
        ReDim EgD(MaxSec), EgU(MaxSec), EgJ(MaxSec), ArDn(MaxSec), ArUp(MaxSec), VDn(MaxSec), VUp(MaxSec), DepD(MaxSec), DepU(MaxSec), SeDn(MaxSec), SeUp(MaxSec)
        ReDim TopWDn(MaxSec), TopWUp(MaxSec), Cd(MaxSec), Ndepth(MaxSec), InletControl(MaxSec), JmpLoc(MaxSec), JmpLen(MaxSec), InlControl(MaxSec), Jump(MaxSec)
        ReDim ScourDepthPiers(MaxPiers, MaxSec), ScourDepthAbutL(MaxSec), ScourDepthAbutR(MaxSec), ScourVelCritical(MaxSec)
        ReDim ScourDepthBedCh(MaxSec), ScourDepthBedLOB(MaxSec), ScourDepthBedROB(MaxSec)
        ' Marks stored results as stale, since the result arrays above were just emptied.
        ResultsAreCurrent = False

        ' MyLabel is sized to MaxLabels, while label picking on the profile chart reads only two
        ' digits, so at most 99 labels can be dragged.
        ReDim MyLabel(MaxLabels), SecSelections(MaxSelections)
        DXFBackOn = False : XMLBackOn = False
        DXFFilename = "" : DXFFilePath = "" : BGImageFilename = "" : BGImageFilePath = ""
        MapxMin = 0 : MapxMax = 0 : MapyMin = 0 : MapyMax = 0
        ControlPtIndex = 0
        ' Eight rows and a single column, index 0, to start.
        ReDim XMLC(7, 0)

        urIndex = 0 : urStored = 0
        ' A freshly started project is not flagged as needing a save.
        INeedSaved = False
    End Sub

    ''' <summary>
    ''' The centroid of a part-full conduit as a fraction of its depth, by depth ratio in percent
    ''' (GetCentroid reads it).
    ''' </summary>
    Sub LoadCentroid()
        Dim Table() As Single = {
            0, 0.004, 0.008, 0.012, 0.016, 0.02, 0.024, 0.028, 0.032, 0.036, 0.04, 0.044,
            0.049, 0.053, 0.057, 0.061, 0.065, 0.069, 0.073, 0.077, 0.082, 0.086, 0.09, 0.094,
            0.098, 0.103, 0.107, 0.111, 0.115, 0.119, 0.124, 0.128, 0.132, 0.137, 0.141, 0.145,
            0.15, 0.154, 0.158, 0.163, 0.167, 0.172, 0.176, 0.181, 0.185, 0.189, 0.194, 0.199,
            0.203, 0.208, 0.212, 0.217, 0.221, 0.226, 0.231, 0.235, 0.24, 0.245, 0.25, 0.254,
            0.259, 0.264, 0.269, 0.274, 0.279, 0.284, 0.289, 0.294, 0.299, 0.304, 0.309, 0.314,
            0.32, 0.325, 0.33, 0.336, 0.341, 0.347, 0.352, 0.358, 0.363, 0.369, 0.375, 0.381,
            0.387, 0.393, 0.399, 0.405, 0.411, 0.418, 0.424, 0.431, 0.438, 0.445, 0.452, 0.459,
            0.466, 0.474, 0.482, 0.491, 1}
        ReDim Centroid(100)
        ' The table holds 101 values, exactly filling indices 0 to 100, so index n gives the value
        ' for a depth ratio of n percent.
        Array.Copy(Table, Centroid, Table.Length)
    End Sub

    ''' <summary>
    ''' Unit labels and factors for GoMetric. The US values are the ones the globals start with.
    ''' </summary>
    Public Sub InitializeUnits()
        ' Only the chosen system's values are written; anything not set in a branch keeps its
        ' earlier value.
        If GoMetric = True Then
            UnitFormat = "0.000"
            UnitFeet = "m"
            UnitInch = "mm"
            UnitArea = "sqm"
            UnitQ = "cms"
            UnitVel = "m/s"
            UnitStress = "Pa"
            UnitSlope = "m/m"
            ' 0.3048 is metres per foot, while 1.0 leaves US values unscaled.
            SIFt = 0.3048
            ' Gravitational acceleration in the selected length unit per second squared.
            g = 9.81
            ManEq = 1.0
            Ku = 1.811
            ' Only the x extents and lower y extent get defaults here; their ranges differ between
            ' the two systems.
            DefxMin = 0
            DefxMax = 100
            DefyMin = 0
        Else
            UnitFormat = "0.00"
            UnitFeet = "ft"
            UnitInch = "in"
            UnitArea = "sqft"
            UnitQ = "cfs"
            UnitVel = "ft/s"
            UnitStress = "lb/sqft"
            UnitSlope = "ft/ft"
            SIFt = 1.0
            g = 32.174
            ManEq = 1.486
            Ku = 1.0
            DefxMin = 100
            DefxMax = 400
            DefyMin = 100
        End If
    End Sub

    ''' <summary>
    ''' Hands the help address to the shell, which opens it in the default browser; any failure is
    ''' caught and reported instead of thrown.
    ''' </summary>
    Public Sub GetHelp()
        'open the online help page in the default browser
        Try
            Process.Start("http://help.vendor.example/channel-studio/")
        Catch
            Msg = "There was a problem connecting to Help"
            MessageBox.Show(Msg, "Cannot Connect to Help", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' action is "Activation", "Deactivation" or "License Check". The answer of the licence server
    ''' is kept in My.Settings (IsReg, SerialNumber and, for a subscription, ExpDate); an answer that
    ''' does not say success and a valid (or deactivated) licence changes nothing.
    ''' </summary>
    Public Sub ActivateEDDProduct(ByVal action As String, ByVal LicKey As String)
        ' Every network, parsing and settings error below ends in the single handler at the
        ' bottom.
        Try
            Dim EddAction As String = ""
            ' Maps the caller's action name onto the action field the licence server expects.
            Select Case action
                Case "Activation" : EddAction = "activate_license"
                Case "Deactivation" : EddAction = "deactivate_license"
                Case "License Check" : EddAction = "check_license"
            End Select
            Dim ItemID As String
            ' The case-sensitive "Sub" prefix on the key picks the subscription item; every other
            ' key is treated as perpetual.
            If LicKey.StartsWith("Sub") Then
                ItemID = "SUBSCRIPTION_ITEM_ID"
            Else
                ItemID = "PERPETUAL_ITEM_ID"
            End If

            ' OR-ing adds TLS 1.2 to the protocols already enabled rather than replacing them.
            ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            Dim request As WebRequest = WebRequest.Create(LicenseAddress)
            request.Method = "POST"
            ' The body is a form-encoded string of three fields: action, key and item id.
            Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes("edd_action=" & EddAction & "&license=" & LicKey & "&item_id=" & ItemID)
            request.ContentType = "application/x-www-form-urlencoded"
            ' The length must be set from the byte count before the request stream is opened and
            ' written.
            request.ContentLength = byteArray.Length
            Dim dataStream As Stream = request.GetRequestStream()
            dataStream.Write(byteArray, 0, byteArray.Length)
            ' Closing the stream completes the body so GetResponse can send it and read the reply.
            dataStream.Close()

            Dim ResponseString As String
            Using response As WebResponse = request.GetResponse()
                Using sr As New StreamReader(response.GetResponseStream())
                    ResponseString = sr.ReadToEnd()
                End Using
            End Using
            ' Removing quotes and braces flattens the JSON answer into "key:value" tokens.
            Dim Answer() As String = ResponseString.Replace("""", "").Replace("{", "").Replace("}", "").Split(","c)

            ' Tokens must match exactly, e.g. {"success":true,"license":"valid"} flattens to
            ' "success:true" and "license:valid" and passes; a space after a colon would make it
            ' fail.
            Dim Passed As Boolean = Answer.Contains("success:true") And
                (Answer.Contains("license:valid") Or (action = "Deactivation" And Answer.Contains("license:deactivated")))
            If Not Passed Then
                ' A failed licence check stays silent; only activation and deactivation tell the
                ' user.
                If action <> "License Check" Then
                    Msg = "We're sorry. " & action & " was unsuccessful." & vbCr & "Please check your License Key and try again."
                    For Each Token In Answer
                        ' Each server error token is appended to the message with a readable
                        ' "Error: " prefix.
                        If Token.StartsWith("error:") Then Msg &= vbCr & Token.Replace("error:", "Error: ")
                    Next
                    MessageBox.Show(Msg, action & " Unsuccessful", MessageBoxButton.OK)
                End If
                ' Leaving here keeps every stored setting as it was.
                Exit Sub
            End If

            ' The expiry date is only taken for subscription keys, and never on deactivation.
            If LicKey.StartsWith("Sub") And action <> "Deactivation" Then
                For Each Token In Answer
                    ' CDate parses the text after the prefix using the current culture and throws
                    ' if it is not a date, which lands in the handler below.
                    If Token.StartsWith("expires:") Then My.Settings.ExpDate = CDate(Token.Replace("expires:", ""))
                Next
            End If
            ' A passing licence check falls through both cases, so IsReg keeps its current value.
            Select Case action
                Case "Activation"
                    My.Settings.IsReg = True
                    MessageBox.Show("Your Product is now activated.", "Activation Succeeded", MessageBoxButton.OK)
                Case "Deactivation"
                    My.Settings.IsReg = False
                    MessageBox.Show("Your Product is now in Trial Mode.", "Deactivation Succeeded", MessageBoxButton.OK)
            End Select
            ' The key is stored after any passing action, deactivation included.
            My.Settings.SerialNumber = LicKey
            ' Without Save the new values would last only for this session.
            My.Settings.Save()

        Catch ex As Exception
            ' Shows the exception text; settings written before the failure are kept in memory but
            ' not saved here.
            MsgBox(ex.Message)
        End Try
    End Sub

End Module
