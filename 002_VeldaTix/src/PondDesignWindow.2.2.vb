Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region "Storage Units"
    ''' <summary>
    ''' Walks the contour rows from the top down, adding half the change in square-root count per
    ''' row pair. Rows where either count is zero add nothing.
    ''' </summary>
    Public Function GetContourElev(ByVal Dx As Single) As Single
        Dim TotalVol As Single = 0
        Dim Dy As Single
        Dim A2 As Single
        Dim DeltaY As Single
        Dim A1 As Single
        GetContourElev = 0

        For X = Grows To 1 Step -1
            If Cnt(0, X, Rno) > 0 And Cnt(0, X - 1, Rno) > 0 Then
                TotalVol += (Cnt(0, X, Rno) ^ 0.5 - Cnt(0, X - 1, Rno) ^ 0.5) / 2
                ' Interpolates inside the row pair that reaches Dx. For example, Dy = 2, DeltaY =
                ' 1 and an overshoot of 0.5 give Elev(X-1) + 0.25.
                If TotalVol >= Dx Then
                    Dy = (Cnt(0, X, Rno) ^ 0.5 - Cnt(0, X - 1, Rno) ^ 0.5) / 2
                    DeltaY = Elev(0, X, Rno) - Elev(0, X - 1, Rno)
                    A1 = TotalVol - Dx
                    A2 = DeltaY * A1 / Dy
                    GetContourElev = Elev(0, X - 1, Rno) + A2
                    Exit For
                ElseIf X = 1 Then
                    GetContourElev = Elev(0, 0, Rno)
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Same walk as GetContourElev, but over the Cta/Ele arrays in steps of 10 rows.
    ''' </summary>
    Public Function GetCtaElev(ByVal Dx As Single) As Single
        Dim TotalVol As Single = 0
        Dim Dy As Single
        Dim A2 As Single
        Dim DeltaY As Single
        Dim A1 As Single
        GetCtaElev = 0
        For X = PondPts To 10 Step -10
            If Cta(X, Rno) > 0 And Cta(X - 10, Rno) > 0 Then
                TotalVol += (Cta(X, Rno) ^ 0.5 - Cta(X - 10, Rno) ^ 0.5) / 2
                If TotalVol >= Dx Then
                    Dy = (Cta(X, Rno) ^ 0.5 - Cta(X - 10, Rno) ^ 0.5) / 2
                    DeltaY = Ele(X, Rno) - Ele(X - 10, Rno)
                    A1 = TotalVol - Dx
                    A2 = DeltaY * A1 / Dy
                    GetCtaElev = Ele(X - 10, Rno) + A2
                    Exit For
                ElseIf X = 10 Then
                    GetCtaElev = Ele(0, Rno)
                End If
            End If
        Next
    End Function
    Public Sub CalcUGStorage()
        Dim InvAP As Single
        Dim InvIP As Single
        Dim ArchCrestArea As Single
        Dim dInv As Single
        Dim TArea1 As Single
        Dim TArea2 As Single
        Dim TArea3 As Single
        Dim EncTotArea As Single
        Dim T As Double
        Dim OutLn1 As Single
        Dim dRise As Single
        Dim dSpan As Single
        Dim Area1 As Single
        Dim Area2 As Single
        Dim Area3 As Single
        Dim BaseArea As Single
        Dim MidArea As Single
        Dim InvWP As Single
        Dim CrestWP As Single
        Dim dCest As Single
        Dim IPond As Single
        Area1 = 0
        Area3 = 0
        ' Without encasement, the stone width is zeroed so the void terms below add nothing.
        If UGEncasement(Rno) = False Then UGEncWidth(Rno) = 0
        If UGEncasement(Rno) = False Then
            InvWP = UGInv(Rno)
            CrestWP = InvWP + UGRise(Rno)
        Else
            InvWP = UGEncElev(Rno)
            ' The crest is the higher of the encasement top and the pipe crown.
            If InvWP + UGEncHt(Rno) > UGInv(Rno) + UGRise(Rno) Then CrestWP = InvWP + UGEncHt(Rno) Else CrestWP = UGInv(Rno) + UGRise(Rno)
        End If
        If UGShape(Rno) = "Arch" Then
            dRise = UGRise(Rno)
            dSpan = UGSpan(Rno) / 2
            ' Area of a half ellipse with the given rise and half span. It is the full arch area
            ' used when the depth reaches the rise.
            ArchCrestArea = dRise * dSpan * Math.PI / 2
        End If
        ' Nb times the width, so this is a total width across all barrels, not an area.
        If UGEncasement(Rno) = True Then EncTotArea = Nb(Rno) * UGEncWidth(Rno) Else EncTotArea = Nb(Rno) * UGSpan(Rno)
        If Header(Rno) = False Then
            If UGEncasement(Rno) Then
                IPond = UGLength(Rno) + UGEncWidth(Rno) - UGSpan(Rno)
            Else
                IPond = UGLength(Rno)
            End If
        Else
            IPond = UGLength(Rno) + UGEncWidth(Rno) + UGSpan(Rno)
        End If
        Elev(StorageIndex, 0, Rno) = InvWP
        ' Only a flat run starts with its full footprint at the base row; a sloped run starts at
        ' zero.
        If UGSlope(Rno) = 0 Then Cnt(StorageIndex, 0, Rno) = IPond * EncTotArea Else Cnt(StorageIndex, 0, Rno) = 0
        TotChStorage(Rno) = 0
        For X = 1 To Grows
            ' Slope is a percent, so the total range includes the drop over the length. For
            ' example, a 4 ft range, length 100 and slope 1 give 5 ft, and Grows = 10 gives 0.5 ft
            ' per row. Row 0 of Stg is not set here, so the stages build on whatever it holds.
            Stg(StorageIndex, X, Rno) = Stg(StorageIndex, X - 1, Rno) + (CrestWP - InvWP + UGLength(Rno) * UGSlope(Rno) * 0.01) / Grows
            Cnt(StorageIndex, X, Rno) = 0
            Elev(StorageIndex, X, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, X, Rno)
            dInv = InvWP + Stg(StorageIndex, X, Rno) - UGInv(Rno)
            If dInv < 0 Then dInv = 0
            ' Depth at the middle of the run, after half the length's drop. It is clamped at zero.
            InvIP = dInv - (UGLength(Rno) / 2) * (UGSlope(Rno) * 0.01)
            If InvIP < 0 Then InvIP = 0
            ' Depth at the far end, after the full drop.
            InvAP = dInv - (UGLength(Rno)) * (UGSlope(Rno) * 0.01)
            If InvAP < 0 Then InvAP = 0
            TArea1 = 0
            TArea2 = 0
            TArea3 = 0
            If UGEncasement(Rno) = True Then
                ' Stone depths at the three sections are each clamped to the range 0..UGEncHt.
                BaseArea = Stg(StorageIndex, X, Rno)
                If BaseArea < 0 Then BaseArea = 0
                If BaseArea > UGEncHt(Rno) Then BaseArea = UGEncHt(Rno)
                MidArea = Stg(StorageIndex, X, Rno) - (UGLength(Rno) / 2) * (UGSlope(Rno) * 0.01)
                If MidArea < 0 Then MidArea = 0
                If MidArea > UGEncHt(Rno) Then MidArea = UGEncHt(Rno)
                Area2 = Stg(StorageIndex, X, Rno) - (UGLength(Rno)) * (UGSlope(Rno) * 0.01)
                If Area2 < 0 Then Area2 = 0
                If Area2 > UGEncHt(Rno) Then Area2 = UGEncHt(Rno)
                Y1 = (IPond * (UGSlope(Rno) * 0.01))
                X1 = IPond
                ' When the far end is still dry, the wet footprint length is found by similar
                ' triangles. For example, IPond 100 and slope 1% give Y1 = 1, and a depth of 0.25
                ' gives X2 = 25.
                If Area2 = 0 Then Y2 = BaseArea : X2 = (Y2 * X1) / Y1 : Cnt(StorageIndex, X, Rno) = X2 * EncTotArea Else Cnt(StorageIndex, X, Rno) = IPond * EncTotArea
            End If
            OutLn1 = 0
            Area1 = 0
            If dInv > 0 Then
                Select Case UGShape(Rno)
                    ' Steps the central angle by 0.001 rad until the segment height (D/2)(1 -
                    ' cos(T/2)) reaches the depth. The segment area is then D²/8 (T - sin T),
                    ' which equals πD²/4 at T = 2π.
                    Case "Circular" : T = 0.001
                        Do
                            ' A depth at or above the rise forces the full circle, which also ends
                            ' the loop.
                            If dInv >= UGRise(Rno) Then T = Math.PI * 2
                            OutLn1 = (UGRise(Rno) / 2) * (1 - Math.Cos(T / 2))
                            If OutLn1 >= dInv Or T = Math.PI * 2 Then TArea1 = (UGRise(Rno) * UGRise(Rno) / 8) * (T - Math.Sin(T)) : Exit Do
                            T += 0.001
                        Loop While T <= Math.PI * 2
                    Case "Box"
                        If dInv < UGRise(Rno) Then TArea1 = UGSpan(Rno) * dInv Else TArea1 = UGSpan(Rno) * UGRise(Rno)
                    Case "Arch"
                        ' Asin needs the depth below the rise, which this branch ensures. At depth
                        ' 0 the expression gives 0, and as the depth nears the rise it tends to
                        ' ArchCrestArea, matching the Else branch.
                        If dInv < UGRise(Rno) Then
                            TArea1 = dRise * dSpan
                            TArea1 = TArea1 * (Math.PI / 2 + Math.Asin(dInv / dRise))
                            TArea1 = TArea1 + (dSpan * dInv * (dRise ^ 2 - dInv ^ 2) ^ 0.5) / dRise
                            TArea1 = TArea1 - ArchCrestArea
                        Else
                            TArea1 = ArchCrestArea
                        End If
                End Select
                Area1 = TArea1
                ' The stone around the pipe holds its voids percent of the space not taken by the
                ' pipe. The pipe area itself counts in full.
                If UGEncasement(Rno) = True And BaseArea > 0 Then
                    dCest = BaseArea * UGEncWidth(Rno)
                    TArea1 = (dCest - TArea1) * UGVoids(Rno) * 0.01 + TArea1
                    If TArea1 < 0 Then TArea1 = 0
                End If
            Else
                If BaseArea > 0 And UGEncasement(Rno) = True Then TArea1 = BaseArea * UGEncWidth(Rno) * UGVoids(Rno) * 0.01 Else TArea1 = 0
            End If
            OutLn1 = 0
            If InvIP > 0 Then
                Select Case UGShape(Rno)
                    Case "Circular" : T = 0.001
                        Do
                            If InvIP >= UGRise(Rno) Then T = Math.PI * 2
                            OutLn1 = (UGRise(Rno) / 2) * (1 - Math.Cos(T / 2))
                            If OutLn1 >= InvIP Or T = Math.PI * 2 Then TArea2 = (UGRise(Rno) * UGRise(Rno) / 8) * (T - Math.Sin(T)) : Exit Do
                            T += 0.001
                        Loop While T <= Math.PI * 2
                    Case "Box"
                        If InvIP < UGRise(Rno) Then TArea2 = UGSpan(Rno) * InvIP Else TArea2 = UGSpan(Rno) * UGRise(Rno)
                    Case "Arch"
                        If InvIP < UGRise(Rno) Then
                            TArea2 = dRise * dSpan
                            TArea2 = TArea2 * (Math.PI / 2 + Math.Asin(InvIP / dRise))
                            TArea2 = TArea2 + (dSpan * InvIP * (dRise ^ 2 - InvIP ^ 2) ^ 0.5) / dRise
                            TArea2 = TArea2 - ArchCrestArea
                        Else
                            TArea2 = ArchCrestArea
                        End If
                End Select
                If UGEncasement(Rno) = True And MidArea > 0 Then
                    dCest = MidArea * UGEncWidth(Rno)
                    TArea2 = (dCest - TArea2) * UGVoids(Rno) * 0.01 + TArea2
                    If TArea2 < 0 Then TArea2 = 0
                End If
            Else
                If MidArea > 0 And UGEncasement(Rno) = True Then TArea2 = MidArea * UGEncWidth(Rno) * UGVoids(Rno) * 0.01 Else TArea2 = 0
            End If
            OutLn1 = 0
            Area3 = 0
            If InvAP > 0 Then
                Select Case UGShape(Rno)
                    Case "Circular" : T = 0.001
                        Do
                            If InvAP >= UGRise(Rno) Then T = Math.PI * 2
                            OutLn1 = (UGRise(Rno) / 2) * (1 - Math.Cos(T / 2))
                            If OutLn1 >= InvAP Or T = Math.PI * 2 Then TArea3 = (UGRise(Rno) * UGRise(Rno) / 8) * (T - Math.Sin(T)) : Exit Do
                            T += 0.001
                        Loop While T <= Math.PI * 2
                    Case "Box"
                        If InvAP < UGRise(Rno) Then TArea3 = UGSpan(Rno) * InvAP Else TArea3 = UGSpan(Rno) * UGRise(Rno)
                    Case "Arch"
                        If InvAP < UGRise(Rno) Then
                            TArea3 = dRise * dSpan
                            TArea3 = TArea3 * (Math.PI / 2 + Math.Asin(InvAP / dRise))
                            TArea3 = TArea3 + (dSpan * InvAP * (dRise ^ 2 - InvAP ^ 2) ^ 0.5) / dRise
                            TArea3 = TArea3 - ArchCrestArea
                        Else
                            TArea3 = ArchCrestArea
                        End If
                End Select
                Area3 = TArea3
                If UGEncasement(Rno) = True And Area2 > 0 Then
                    dCest = Area2 * UGEncWidth(Rno)
                    TArea3 = (dCest - TArea3) * UGVoids(Rno) * 0.01 + TArea3
                    If TArea3 < 0 Then TArea3 = 0
                End If
            Else
                If Area2 > 0 And UGEncasement(Rno) = True Then TArea3 = Area2 * UGEncWidth(Rno) * UGVoids(Rno) * 0.01 Else TArea3 = 0
            End If
            ' Prismoidal rule over the length, L/6 (A1 + 4Am + A3), with 0.1667 standing for 1/6.
            Ts(StorageIndex, X, Rno) = UGLength(Rno) * 0.1667 * (TArea1 + 4 * TArea2 + TArea3)
            Ts(StorageIndex, X, Rno) *= Nb(Rno)
            If Not Header(Rno) And UGEncasement(Rno) Then 'Add FE Areas
                Dim dWidth As Single = (UGEncWidth(Rno) - UGSpan(Rno)) / 2
                Dim Voids1 As Single = BaseArea * EncTotArea * dWidth * UGVoids(Rno) * 0.01
                Dim Voids2 As Single = Area2 * EncTotArea * dWidth * UGVoids(Rno) * 0.01
                Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) + Voids2 + Voids1
            ElseIf Header(Rno) And Not UGEncasement(Rno) Then
                Ts(StorageIndex, X, Rno) += TArea1 * EncTotArea
                Ts(StorageIndex, X, Rno) += TArea3 * EncTotArea
            ElseIf Header(Rno) And UGEncasement(Rno) Then
                Dim dWidth As Single = (UGEncWidth(Rno) / 2) + (UGSpan(Rno) / 2)
                Dim Voids1 As Single = BaseArea * EncTotArea * dWidth * UGVoids(Rno) * 0.01
                Dim Voids2 As Single = Area2 * EncTotArea * dWidth * UGVoids(Rno) * 0.01
                Dim WidthPond As Single = EncTotArea - (2 * (UGEncWidth(Rno) - UGSpan(Rno)) / 2)
                Dim InvStor As Single = Area1 * WidthPond
                Dim ICrestStor As Single = Area3 * WidthPond
                Dim Void1 As Single = Voids1 - InvStor * UGVoids(Rno) * 0.01 + InvStor
                Dim Void2 As Single = Voids2 - ICrestStor * UGVoids(Rno) * 0.01 + ICrestStor
                Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) + Void1 + Void2
            End If
            ' Ins holds the increment since the previous row. TotChStorage ends as the top row's
            ' total.
            Ins(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) - Ts(StorageIndex, X - 1, Rno)
            TotChStorage(Rno) = Ts(StorageIndex, X, Rno)
        Next
    End Sub
    Public Sub CalcUGStorManuf()
        Dim T As Double
        Dim OutLn1 As Single
        Dim TArea1 As Single
        Dim dInv As Single
        Dim StgDepth As Single
        Dim Cwidth As Single
        Dim Side As Single
        Dim InvWP As Single
        Dim CrestArea As Single
        Dim ArchCrestArea As Single
        Dim BRise As Single
        Dim dMid As Single
        Dim vArea As Single = 0
        Dim Area1 As Single = 0
        Dim WidthStor As Single = 0
        ' Sizes here are in inches and are converted with InchesPerFt. UGEncHt and UGEncWidth are
        ' stored back in feet.
        Dim dRise As Single = UGRise(Rno) / InchesPerFt
        Dim dSpan As Single = UGSpan(Rno) / InchesPerFt
        ' Manufactured chambers always sit in a flat stone bed without a header.
        UGEncasement(Rno) = True
        UGSlope(Rno) = 0
        Header(Rno) = False
        UGEncHt(Rno) = (UGBelow(Rno) + UGRise(Rno) + UGAbove(Rno)) / InchesPerFt
        If UGRows(Rno) > 1 Then UGEncWidth(Rno) = (UGSpan(Rno) + UGSpacing(Rno)) / InchesPerFt Else UGEncWidth(Rno) = UGSpan(Rno) / InchesPerFt
        UGInv(Rno) = UGEncElev(Rno) + UGBelow(Rno) / InchesPerFt
        InvWP = UGEncElev(Rno)
        If InvWP + UGEncHt(Rno) > UGInv(Rno) + dRise Then CrestArea = InvWP + UGEncHt(Rno) Else CrestArea = UGInv(Rno) + dRise
        ' Bed width is two side margins, plus every row's span, plus the gaps between rows. For
        ' example, sides 12, three 36 in rows and 6 in spacing give 144 in, which is 12 ft at 12
        ' in per foot.
        Side = (UGSides(Rno) * 2 + UGRows(Rno) * UGSpan(Rno) + (UGRows(Rno) - 1) * UGSpacing(Rno)) / InchesPerFt
        If UGShape(Rno) = "Arch" Then
            BRise = dRise : dMid = dSpan / 2 : ArchCrestArea = BRise * dMid * Math.PI / 2
            ' MinBase is the chamber storage per unit length. After the loop narrows dMid, the
            ' full arch area is still set to MinBase, so a full chamber matches UGChStor per
            ' length.
            Dim MinBase As Single = UGChStor(Rno) / UGLength(Rno)
            Dim SpanStep As Single
            ' The span is searched in steps of 0.001 for metric units and 0.01 otherwise.
            If GoMetric Then SpanStep = -0.001 Else SpanStep = -0.01
            For TrySpan As Single = dSpan To 0.01 Step SpanStep
                dMid = TrySpan / 2 : ArchCrestArea = BRise * dMid * Math.PI / 2
                If ArchCrestArea <= MinBase Then Exit For
            Next
            ArchCrestArea = MinBase
        End If
        ' Bed length is the chambers in each row laid end to end, plus end space and an end cap at
        ' both ends.
        Cwidth = UGLength(Rno) * Nb(Rno) / UGRows(Rno)
        Cwidth = Cwidth + 2 * UGEnds(Rno) / InchesPerFt + 2 * EndCapLen / InchesPerFt
        Elev(StorageIndex, 0, Rno) = InvWP
        If UGSlope(Rno) = 0 Then Cnt(StorageIndex, 0, Rno) = Cwidth * Side Else Cnt(StorageIndex, 0, Rno) = 0
        TotChStorage(Rno) = 0
        For X = 1 To Grows
            Area1 = 0
            WidthStor = 0
            vArea = 0
            Stg(StorageIndex, X, Rno) = Stg(StorageIndex, X - 1, Rno) + (CrestArea - InvWP + UGLength(Rno) * UGSlope(Rno) * 0.01) / Grows
            Cnt(StorageIndex, X, Rno) = 0
            Elev(StorageIndex, X, Rno) = Elev(StorageIndex, 0, Rno) + Stg(StorageIndex, X, Rno)
            dInv = InvWP + Stg(StorageIndex, X, Rno) - UGInv(Rno)
            If dInv < 0 Then dInv = 0
            TArea1 = 0
            StgDepth = Stg(StorageIndex, X, Rno)
            If StgDepth < 0 Then StgDepth = 0
            Cnt(StorageIndex, X, Rno) = Cwidth * Side
            WidthStor = StgDepth * Cnt(StorageIndex, X, Rno)
            OutLn1 = 0
            If dInv > 0 Then
                Select Case UGShape(Rno)
                    Case "Circular" : T = 0.001
                        Do
                            If dInv >= dRise Then T = Math.PI * 2
                            OutLn1 = (dRise / 2) * (1 - Math.Cos(T / 2))
                            If OutLn1 >= dInv Or T = Math.PI * 2 Then TArea1 = (dRise * dRise / 8) * (T - Math.Sin(T)) : Exit Do Else T += 0.001
                        Loop While T <= Math.PI * 2
                    Case "Box"
                        If dInv < dRise Then TArea1 = dSpan * dInv Else TArea1 = dSpan * dRise
                    Case "Arch"
                        If dInv < dRise Then
                            TArea1 = BRise * dMid
                            TArea1 = TArea1 * (Math.PI / 2 + Math.Asin(dInv / BRise))
                            TArea1 = TArea1 + (dMid * dInv * (BRise ^ 2 - dInv ^ 2) ^ 0.5) / BRise
                            TArea1 = TArea1 - ArchCrestArea
                        Else
                            TArea1 = ArchCrestArea
                        End If
                        If EndCapStor > 0 Then
                            ' End cap storage is scaled by how full the chamber is, then counted
                            ' at both ends of every row.
                            Dim VoidRatio As Single = TArea1 / ArchCrestArea
                            vArea = EndCapStor * VoidRatio * UGRows(Rno) * 2
                        End If
                End Select
                Area1 = TArea1 * UGLength(Rno) * Nb(Rno) + vArea
            End If
            ' Stone voids take their percent of the bed volume outside the chambers. Chvoids is
            ' applied as a fraction, not a percent.
            Dim InvFill As Single = (WidthStor - Area1) * UGVoids(Rno) * 0.01
            InvFill += Area1 * Chvoids
            Ts(StorageIndex, X, Rno) = InvFill
            Ins(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) - Ts(StorageIndex, X - 1, Rno)
            TotChStorage(Rno) = Ts(StorageIndex, X, Rno)
        Next
    End Sub
#End Region
    Private Sub cmbShape_DropDownClosed(ByVal sender As Object, ByVal e As EventArgs) Handles cmbShape.DropDownClosed
        If cmbShape.SelectedItem = "Circular" Then
            ' Selecting Circular copies the value in row 2 into row 4 of the grid. Focus then
            ' moves to row 5.
            PondGrid(4, 0) = PondGrid(2, 0)
            CType(Me.PondGrid, System.Windows.UIElement).Focus()
            PondGrid.Select(5, 0, True)
        End If
    End Sub
End Class
