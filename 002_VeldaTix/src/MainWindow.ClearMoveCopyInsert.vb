Imports System.Windows
Imports System.Windows.Threading
Imports System.Data.SqlClient
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports System.Deployment.Application
Imports System.Windows.Markup

Partial Public Class MainWindow
    Inherits System.Windows.Window

    'Variables


#Region "Insert and Copy Hydrographs"
    ''' <summary>
    ''' This must reset the same arrays the move routines copy, so an inserted slot carries no data
    ''' from the hydrograph that moved out of it.
    ''' </summary>
    Sub ClearHydrograph(ByVal Z As Integer) 'sets hydrograph=Z to blank
        Dim X As Integer
        HydType(Z) = "" : HydName(Z) = ""
        XCoord(Z) = 0 : YCoord(Z) = 0
        InflowA(Z) = 0 : InflowB(Z) = 0
        ''MainRunoff data
        AR(Z) = 0 : BS(Z) = 0 : Hyl(Z) = 0 : CN(Z) = 0
        ALF(Z) = 0 : RLF(Z) = 0
        For Y = 1 To Idf
            MRQT(Z, Y) = 0 : MRSDF(Z, Y) = 0 : MRStor(Z, Y) = 0 : Intens(Z, Y) = 0
        Next Y
        TcMethod(Z) = "" : Tc(Z) = 0 : Lag(Z) = 0
        For Y = 1 To Idf
            Qpk(Z, Y) = 0 : Tpk(Z, Y) = 0 : Vol(Z, Y) = 0
            CenterOfMass(Z, Y, 0) = 0 : CenterOfMass(Z, Y, 1) = 0
        Next Y
        'CompositeCN data
        For Y = 1 To MaxComposite
            CompDesc(Z, Y) = "" : CompA(Z, Y) = 0 : CompCN(Z, Y) = 0
        Next Y
        'Sheet and Channel runoff segments (Tr55)
        For Y = 1 To 3
            SheetDescr(Z, Y) = "" : SheetNv(Z, Y) = 0 : SheetFl(Z, Y) = 0
            SheetPrecip(Z, Y) = 0 : SheetSlope(Z, Y) = 0
            ShallowFl(Z, Y) = 0 : ShallowSlope(Z, Y) = 0 : ShallowSurface(Z, Y) = ""
            ChannelArea(Z, Y) = 0 : ChannelWp(Z, Y) = 0 : ChannelSlope(Z, Y) = 0
            ChannelNv(Z, Y) = 0 : ChannelFl(Z, Y) = 0
        Next Y
        'Reach routing data
        ReachX(Z) = 0 : ReachM(Z) = 0 : Cv(Z) = 0
        ReachType(Z) = "" : Cl(Z) = 0
        For Y = 1 To Idf
            Rcf(Z, Y) = 0 : AveVelocity(Z, Y) = 0
        Next Y
        'Reservior routing data
        Rn(Z) = 0 : StartElev(Z) = 0
        For Y = 1 To Idf
            Mel(Z, Y) = 0 : Mstor(Z, Y) = 0 : MaxRiser(Z, Y) = 0
        Next Y
        LowerRn(Z) = 0 : PondConnect(Z) = False
        For Y = 1 To Idf
            InMEL(Z, Y) = 0 : InMSTOR(Z, Y) = 0 : InQPK(Z, Y) = 0
            For X = 0 To Pts
                HExfil(X, Y) = 0 : InH(X, Z, Y) = 0 : IEvT(X, Z, Y) = 0
            Next X
        Next Y
        'Diversion data
        DivertMethod(Z) = 1 : DivertQ(Z) = 0 : DivertRatio(Z) = 0
        DivertStruct(Z) = 0 : DivertVol(Z) = 0

        ' This row is cleared across every column, so a blank slot combines no hydrographs.
        For X = 1 To MaxHyd
            ComboSel(Z, X) = False
        Next X
        For X = 1 To Idf
            ' Points start at 0 here, while the move routines copy Hyd from point 1. Point 0 of
            ' the slot is zeroed only by this clear.
            For Y = 0 To Pts
                Hyd(Y, Z, X) = 0
            Next Y
        Next X
    End Sub
    ''' <summary>
    ''' This closes the gap left at HNo, so every link that points above HNo drops by one.
    ''' </summary>
    Sub MoveHydrographUp(ByVal X As Integer) 'move all data in array X into X-1

        Y = X - 1
        Dim Z, K As Integer

        Select Case HydType(X)
            Case "Pond Route", "Reach"
                ' InflowB pointing exactly at HNo is dropped to 0. InflowB above HNo drops by one.
                If PondConnect(X) = True And InflowB(X) > 0 Then
                    If InflowB(X) > HNo Then 'hydrograph to be deleted was routed
                        InflowB(Y) = InflowB(X) - 1 'hyd b is routed
                    ElseIf InflowB(X) = HNo Then
                        InflowB(Y) = 0 'hyd to be deleted - no route
                    Else
                        InflowB(Y) = InflowB(X)
                    End If
                Else
                    InflowB(Y) = 0
                End If
                ' InflowA above HNo drops by one. InflowA pointing exactly at HNo is dropped to 0.
                If InflowA(X) > HNo Then 'hydrograph to be deleted was routed
                    InflowA(Y) = InflowA(X) - 1 'hyd a is routed
                ElseIf InflowA(X) = HNo Then
                    InflowA(Y) = 0 'hyd to be deleted - no route
                Else
                    InflowA(Y) = InflowA(X)
                End If
            Case "Junction"
                ' For columns at or above HNo, column Z+1 is read, which drops the HNo column and
                ' closes the gap.
                For Z = 1 To MaxHyd - 1
                    Select Case Z
                        Case Is < HNo
                            ComboSel(Y, Z) = ComboSel(X, Z)
                        Case Else 'Z=Hno
                            ComboSel(Y, Z) = ComboSel(X, Z + 1)
                    End Select
                Next Z
                ' A junction never lists itself as one of its own inputs.
                ComboSel(Y, Y) = False

            Case "Diversion1", "Diversion2" 'InflowA
                ' A diversion's InflowA above HNo drops by one and one at HNo is dropped to 0; one
                ' below HNo keeps its number.
                If InflowA(X) < HNo Then
                    InflowA(Y) = InflowA(X)
                ElseIf InflowA(X) = HNo Then
                    InflowA(Y) = 0
                Else
                    InflowA(Y) = InflowA(X) - 1
                End If
            Case Else 'if x is not routed and x-1 is not
                InflowA(Y) = InflowA(X)
        End Select

        HydType(Y) = HydType(X) : HydName(Y) = HydName(X)
        XCoord(Y) = XCoord(X) : YCoord(Y) = YCoord(X)
        ''MainRunoff data
        AR(Y) = AR(X) : BS(Y) = BS(X) : Hyl(Y) = Hyl(X) : CN(Y) = CN(X)
        ALF(Y) = ALF(X) : RLF(Y) = RLF(X)
        For Z = 1 To Idf
            MRQT(Y, Z) = MRQT(X, Z) : MRSDF(Y, Z) = MRSDF(X, Z)
            MRStor(Y, Z) = MRStor(X, Z) : Intens(Y, Z) = Intens(X, Z)
        Next Z
        TcMethod(Y) = TcMethod(X) : Tc(Y) = Tc(X) : Lag(Y) = Lag(X)
        For Z = 1 To Idf
            Qpk(Y, Z) = Qpk(X, Z) : Tpk(Y, Z) = Tpk(X, Z)
            Vol(Y, Z) = Vol(X, Z)
            CenterOfMass(Y, Z, 0) = CenterOfMass(X, Z, 0)
            CenterOfMass(Y, Z, 1) = CenterOfMass(X, Z, 1)
        Next Z
        'CompositeCN data
        For Z = 1 To MaxComposite
            CompDesc(Y, Z) = CompDesc(X, Z)
            CompA(Y, Z) = CompA(X, Z) : CompCN(Y, Z) = CompCN(X, Z)
        Next Z
        'Sheet and Channel runoff segments (Tr55)
        For Z = 1 To 3
            SheetDescr(Y, Z) = SheetDescr(X, Z) : SheetNv(Y, Z) = SheetNv(X, Z)
            SheetFl(Y, Z) = SheetFl(X, Z) : SheetPrecip(Y, Z) = SheetPrecip(X, Z)
            SheetSlope(Y, Z) = SheetSlope(X, Z) : ShallowFl(Y, Z) = ShallowFl(X, Z)
            ShallowSlope(Y, Z) = ShallowSlope(X, Z) : ShallowSurface(Y, Z) = ShallowSurface(X, Z)
            ChannelArea(Y, Z) = ChannelArea(X, Z) : ChannelWp(Y, Z) = ChannelWp(X, Z)
            ChannelSlope(Y, Z) = ChannelSlope(X, Z) : ChannelNv(Y, Z) = ChannelNv(X, Z)
            ChannelFl(Y, Z) = ChannelFl(X, Z)
        Next Z
        'Reach routing data
        ReachX(Y) = ReachX(X) : ReachM(Y) = ReachM(X) : Cv(Y) = Cv(X)
        ReachType(Y) = ReachType(X) : Cl(Y) = Cl(X)
        For Z = 1 To Idf
            AveVelocity(Y, Z) = AveVelocity(X, Z) : Rcf(Y, Z) = Rcf(X, Z)
        Next Z
        'Reservior routing data
        Rn(Y) = Rn(X) : StartElev(Y) = StartElev(X)
        For Z = 1 To Idf
            Mel(Y, Z) = Mel(X, Z) : Mstor(Y, Z) = Mstor(X, Z)
            MaxRiser(Y, Z) = MaxRiser(X, Z)
        Next Z
        LowerRn(Y) = LowerRn(X) : PondConnect(Y) = PondConnect(X)
        For Z = 1 To Idf
            InMEL(Y, Z) = InMEL(X, Z) : InMSTOR(Y, Z) = InMSTOR(X, Z)
            InQPK(Y, Z) = InQPK(X, Z)
            For K = 0 To Pts
                InH(K, Y, Z) = InH(K, X, Z) : IEvT(K, Y, Z) = IEvT(K, X, Z)
            Next K
        Next Z
        'Diversion data
        DivertMethod(Y) = DivertMethod(X) : DivertQ(Y) = DivertQ(X) : DivertRatio(Y) = DivertRatio(X)
        DivertStruct(Y) = DivertStruct(X) : DivertVol(Y) = DivertVol(X)

        'Full hydrographs
        For Z = 1 To Idf
            For K = 1 To Pts
                Hyd(K, Y, Z) = Hyd(K, X, Z)
            Next K
        Next Z

    End Sub
    Sub MoveHydrographDown(ByVal X As Integer) 'move all data in array X-1 into X
        HydType(X) = HydType(X - 1) : HydName(X) = HydName(X - 1)
        XCoord(X) = XCoord(X - 1) : YCoord(X) = YCoord(X - 1)
        Dim Z, K As Integer
        ''MainRunoff data
        AR(X) = AR(X - 1) : BS(X) = BS(X - 1) : Hyl(X) = Hyl(X - 1) : CN(X) = CN(X - 1)
        ALF(X) = ALF(X - 1) : RLF(X) = RLF(X - 1)
        For Z = 1 To Idf
            MRQT(X, Z) = MRQT(X - 1, Z) : MRSDF(X, Z) = MRSDF(X - 1, Z)
            MRStor(X, Z) = MRStor(X - 1, Z) : Intens(X, Z) = Intens(X - 1, Z)
        Next Z
        TcMethod(X) = TcMethod(X - 1) : Tc(X) = Tc(X - 1) : Lag(X) = Lag(X - 1)
        For Z = 1 To Idf
            Qpk(X, Z) = Qpk(X - 1, Z) : Tpk(X, Z) = Tpk(X - 1, Z)
            Vol(X, Z) = Vol(X - 1, Z)
            CenterOfMass(X, Z, 0) = CenterOfMass(X - 1, Z, 0)
            CenterOfMass(X, Z, 1) = CenterOfMass(X - 1, Z, 1)
        Next Z
        'CompositeCN data
        For Z = 1 To MaxComposite
            CompDesc(X, Z) = CompDesc(X - 1, Z)
            CompA(X, Z) = CompA(X - 1, Z) : CompCN(X, Z) = CompCN(X - 1, Z)
        Next Z
        'Sheet and Channel runoff segments (Tr55)
        For Z = 1 To 3
            SheetDescr(X, Z) = SheetDescr(X - 1, Z) : SheetNv(X, Z) = SheetNv(X - 1, Z)
            SheetFl(X, Z) = SheetFl(X - 1, Z) : SheetPrecip(X, Z) = SheetPrecip(X - 1, Z)
            SheetSlope(X, Z) = SheetSlope(X - 1, Z) : ShallowFl(X, Z) = ShallowFl(X - 1, Z)
            ShallowSlope(X, Z) = ShallowSlope(X - 1, Z) : ShallowSurface(X, Z) = ShallowSurface(X - 1, Z)
            ChannelArea(X, Z) = ChannelArea(X - 1, Z) : ChannelWp(X, Z) = ChannelWp(X - 1, Z)
            ChannelSlope(X, Z) = ChannelSlope(X - 1, Z) : ChannelNv(X, Z) = ChannelNv(X - 1, Z)
            ChannelFl(X, Z) = ChannelFl(X - 1, Z)
        Next Z
        'Reach routing data
        ReachX(X) = ReachX(X - 1) : ReachM(X) = ReachM(X - 1) : Cv(X) = Cv(X - 1)
        ReachType(X) = ReachType(X - 1) : Cl(X) = Cl(X - 1)
        For Z = 1 To Idf
            AveVelocity(X, Z) = AveVelocity(X - 1, Z) : Rcf(X, Z) = Rcf(X - 1, Z)
        Next Z
        'Reservior routing data
        Rn(X) = Rn(X - 1) : StartElev(X) = StartElev(X - 1)
        For Z = 1 To Idf
            Mel(X, Z) = Mel(X - 1, Z) : Mstor(X, Z) = Mstor(X - 1, Z)
            MaxRiser(X, Z) = MaxRiser(X - 1, Z)
        Next Z
        LowerRn(X) = LowerRn(X - 1) : PondConnect(X) = PondConnect(X - 1)
        For Z = 1 To Idf
            InMEL(X, Z) = InMEL(X - 1, Z) : InMSTOR(X, Z) = InMSTOR(X - 1, Z)
            InQPK(X, Z) = InQPK(X - 1, Z)
            For K = 0 To Pts
                InH(K, X, Z) = InH(K, X - 1, Z) : IEvT(K, X, Z) = IEvT(K, X - 1, Z)
            Next K
        Next Z
        'Diversion data
        DivertMethod(X) = DivertMethod(X - 1) : DivertQ(X) = DivertQ(X - 1) : DivertRatio(X) = DivertRatio(X - 1)
        DivertStruct(X) = DivertStruct(X - 1) : DivertVol(X) = DivertVol(X - 1)

        'Full hydrographs
        For Z = 1 To Idf
            For K = 1 To Pts
                Hyd(K, X, Z) = Hyd(K, X - 1, Z)
            Next K
        Next Z


        ' HydType(X) already holds the moved hydrograph's type here, so links are adjusted by that
        ' type. Any reference at or above HNo gains one because those hydrographs moved down. With
        ' HNo=3, a reach at 5 routed from 4 becomes a reach at 6 routed from 5, while one routed
        ' from 2 still reads 2.
        Select Case HydType(X)
            Case "Pond Route", "Reach"
                If PondConnect(X - 1) = True And InflowB(X - 1) > 0 Then
                    If InflowB(X - 1) < HNo Then 'hydrograph to be deleted was routed
                        InflowB(X) = InflowB(X - 1)  'hyd b is routed
                    Else 'greater than hno
                        InflowB(X) = InflowB(X - 1) + 1
                    End If
                Else
                    InflowB(X) = 0
                End If
                If InflowA(X - 1) < HNo Then 'hydrograph to be deleted was routed
                    InflowA(X) = InflowA(X - 1)  'hyd b is routed
                Else
                    InflowA(X) = InflowA(X - 1) + 1
                End If
            Case "Junction"
                ' Column HNo is the new blank and is set False. Columns above it take the old
                ' column Z-1, so each junction keeps the same inputs under their new numbers.
                For Z = 1 To MaxHyd - 1
                    Select Case Z
                        Case Is < HNo
                            ComboSel(X, Z) = ComboSel(X - 1, Z)
                        Case HNo
                            ComboSel(X, Z) = False
                        Case Else
                            ComboSel(X, Z) = ComboSel(X - 1, Z - 1)
                    End Select
                Next Z
                InflowA(X) = 0 'was ComboSel(x,y) but that doesnt work since combosel(hno,...) clears these rules
            Case "Diversion1", "Diversion2" 'InflowA
                ' A diversion's InflowA at or above HNo gains one; one below HNo keeps its number.
                If InflowA(X - 1) < HNo Then
                    InflowA(X) = InflowA(X - 1)
                Else
                    InflowA(X) = InflowA(X - 1) + 1
                End If
            Case Else 'if x is not routed and x-1 is not
                ' A hydrograph that is not routed keeps its InflowA and never keeps an InflowB.
                InflowA(X) = InflowA(X - 1)
                InflowB(X) = 0
        End Select

    End Sub
    Sub RemoveIconImage(ByVal Z As Integer)
        'this finds and removes the icon image (rectangle, circle) from the canvas
        'Z is the Hydrograph number
        Dim ImageName As String
        Dim ChildImage As Image

        For Each ChildImage In Canvas1.Children.OfType(Of Image)()
            ImageName = Convert.ToString(ChildImage.Name)
            ' Only the last three characters of the name are read, and Val reads digits only up to
            ' the first non-digit. The number must therefore fill those three characters, as in
            ' "...012". A name ending "g12" reads as 0, and numbers above 999 cannot be matched.
            If Val(Right(ImageName, 3)) = Z Then
                Canvas1.Children.Remove(ChildImage)
                ' Removing a child changes Children while OfType is still enumerating it. Exiting
                ' at once stops the enumerator from advancing over the changed collection. Only
                ' the first match is removed.
                Exit For
            End If
        Next

        IconLabel = New Label
        Dim LabelName As String
        For Each IconLabel In Canvas1.Children.OfType(Of Label)()
            LabelName = Convert.ToString(IconLabel.Name)
            ' Labels use the same three-character number rule as the images.
            If Val(Right(LabelName, 3)) = Z Then
                Canvas1.Children.Remove(IconLabel)
                Exit For
            End If
        Next
    End Sub
    Private Sub btnCopy_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCopy.Click
        'marks the selected runoff hydrograph as the one being copied
        Select Case TabControl1.SelectedIndex
            ' Tabs beyond index 2 ignore Copy.
            Case Is > 2
            Case Else
                'determine which hydrograph is being copied
                If HydSelections(2) > 0 Then
                    ' A second selection means more than one hydrograph was picked. Every path
                    ' clears all selections before leaving.
                    MessageBox.Show("Only one hydrograph can be Copied.", "Copy Hydrograph")
                    For X = 1 To MaxSelections
                        HydSelections(X) = 0
                    Next X
                    Exit Sub
                Else
                    HNo = HydSelections(1) 'hno is the hydrograph being copied
                    For X = 1 To MaxSelections
                        HydSelections(X) = 0
                    Next X
                End If
                'end determine which hydrograph is being copied

                'check that copied hydrograph is a runoff hydrograph
                If HNo = 0 Then
                    Msg = "Please select a hydrograph."
                    MessageBox.Show(Msg, "Copy Hydrograph")
                    Exit Sub
                Else
                    ' Any type not listed here is treated as a runoff hydrograph and may be
                    ' copied.
                    Select Case HydType(HNo)
                        Case "Reach", "Junction", "Pond Route", "Diversion1", "Diversion2"
                            Msg = "Only Runoff Hydrographs can be copied."
                            MessageBox.Show(Msg, "Copy Hydrograph")
                            Exit Sub
                    End Select
                End If
                'end check that copied hydrograph is a runoff hydrograph


                CopyHyd = HNo 'set copied hydrograph to be hno
                ' "##0" prints the number without leading zeros.
                Msg = "Hydrograph " & Format(HNo, "##0") & " (" & HydType(HNo) & ") copied."
                MessageBox.Show(Msg, "Copy Hydrograph")
                ' The selections were cleared above, so the copied hydrograph is selected again
                ' and stays highlighted.
                HydSelections(1) = HNo

        End Select
    End Sub
    Private Sub btnInsert_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnInsert.Click
        'inserts a blank hydrograph at the selected hydrograph index
        'all subsequent hydrographs are moved down.

        'determine insert point
        FromHyd = 0
        ToHyd = 0

        ' As with Copy, a second selection rejects the action and all selections are cleared.
        If HydSelections(2) > 0 Then
            MessageBox.Show("Please choose a single insertion point.", "Insert Hydrograph")
            For X = 1 To MaxSelections
                HydSelections(X) = 0
            Next X
            Exit Sub

        End If
        If HydSelections(1) = 0 Then
            Msg = "Please choose an insertion point."
            MessageBox.Show(Msg, "Insert Hydrograph")
            Exit Sub
        End If

        ' HNo is shared with the move routines, which use it as the pivot for renumbering links.
        ' It must be set before the shift.
        HNo = HydSelections(1) 'this is the insert point
        For X = 1 To MaxSelections
            HydSelections(X) = 0
        Next X

        ' Index 0 is not a hydrograph slot, so the insert point is held at 1 or above.
        If HNo < 1 Then
            HNo = 1
        End If
        ' The insertion point moves one slot earlier, so the blank is not placed directly before a
        ' Diversion2 entry.
        If HydType(HNo) = "Diversion2" Then
            HNo = HNo - 1
        End If
        'end determine insert point

        'Original hydrographs: 1 2 3
        'Insert before      X'1 2 3                          x=1
        'Insert after       1 2'X 3 (we dont do)           x=2 -- 1 
        'Insert before 2   1 X'2 3                          x=2
        'Insert before 3   1 2 X'3                          x=3 
        'Insert after end  1 2 3 X' (not possible)          x=4 -- 1

        'If data is shoved down, the correction factor after insert is just 1+ CorrectionFactor
        'Before Insert      after move down                            correct=0
        'X'1 2 3            Blank X'2 3                                    -1
        '1 2'X 3            1 2'Blank X'3                                   0
        '1 X'2 3            1 Blank X'2 3                                  -1
        '1 2 X'3            1 2 Blank X'3                                  -2    

        'if the hydrograph is placed at Hno and data from X-1 is shoved into the next space
        'Before Insert      after move down                               
        'X'1 2 3            1'1 2 3                                   
        '1 2'X 3            1 2'2 3                                  
        '1 X'2 3            1 2'X 3                                  
        '1 2 X'3            1 2'3                                

        If HydType(MaxHyd) <> Nothing Then
            ' The shift discards slot MaxHyd, so an occupied last slot would be lost. A Nothing
            ' string compares equal to "" here, so only a non-empty type blocks the insert.
            Msg = "Can't insert. There are too many existing hydrographs. " & MaxHyd & " is the maximum."
            MessageBox.Show(Msg, "Insert")
            Exit Sub
        End If
        ' No Exit Sub follows this line, so the cursor reset at the end is reached unless a called
        ' routine throws.
        Mouse.OverrideCursor = Cursors.Wait
        'get rid of any routings
        For X = MaxHyd To HNo + 1 Step -1 'move down (HNo+1) thru MaxHyd
            MoveHydrographDown(X)
        Next

        ClearHydrograph(HNo) 'sets array data to blank at hydrograph=X
        For X = 1 To Idf
        Next X

        'remove hydrograph icons
        For X = MaxHyd To HNo Step -1
            ' Icons are removed from HNo upward because every one of those slots changed its
            ' number. Only slots HNo+1 onward are redrawn below, since HNo is now blank.
            RemoveIconImage(X)
        Next X

        'Put the objects back on the screen
        For X = (HNo + 1) To MaxHyd
            ' Empty slots get no icon.
            If HydType(X) <> "" Then AddNewIcon(X)
        Next X

        Call DrawConnections()

        TurnOffSelectorRect()

        SetUpTableGrid()

        ' Grid rows are zero-based, so hydrograph HNo is row HNo-1.
        GridTable.Select(HNo - 1, 0, True)
        Select Case TabControl1.SelectedIndex
            Case 0
                Msg = "A blank hydrograph has been inserted as Number " & Str(HNo) & "."
                MessageBox.Show(Msg, "Insert Hydrograph")
            Case 1
                ' On tab 1 the new blank stays selected for the next action.
                HydSelections(1) = HNo

        End Select
        ChooseInputTab()
        SetupChartList()
        Mouse.OverrideCursor = Nothing

    End Sub
#End Region 'Insert and Copy Hydrographs

End Class
