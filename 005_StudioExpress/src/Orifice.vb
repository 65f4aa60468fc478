' Works out orifice area, flow, head and velocity for the orifice indexed by the shared OrNo.
' Results go into column 0 of the shared Or arrays. ComputeOrifice picks the case from OrMethod: a
' given head, a known flow, or a fixed known head. ComputeAreaOr must run before ComputeOrQ or
' ComputeOrH, because both read OrArea. The module field Qq carries the flow from ComputeOrQ back
' to the caller.
Imports System.Windows

Module Orifice
    ''' <summary>
    ''' The last flow set by ComputeOrQ. Orifice types other than 1 to 3 leave it unchanged.
    ''' </summary>
    Private Qq As Single
    ''' <summary>
    ''' Maps a type code from 1 to 3 to its display name. Any other code gives an empty string.
    ''' </summary>
    Function GetOrShape(C As Integer) As String
        Dim SV As String = ""
        Select Case C
            Case 1 : SV = "Circular"
            Case 2 : SV = "Rectangular"
            Case 3 : SV = "Orifice Plate"
        End Select
        GetOrShape = SV
    End Function

    Public Sub ComputeOrifice(D As Single)
        ' Results are cleared first, so an orifice type with no area formula keeps an area of 0
        ' and falls into the zero branches.
        OrHead(OrNo, 0) = 0 : OrArea(OrNo, 0) = 0 : OrVel(OrNo, 0) = 0
        Select Case OrMethod(OrNo)
            Case 0
                ComputeAreaOr()
                If OrArea(OrNo, 0) > 0 Then
                    ' Tailwater above the orifice elevation reduces the working head, with a floor
                    ' of 0. For example, D 3 with Tw 102 and Elev 101 gives D 2.
                    If OrTw(OrNo) > OrElev(OrNo) Then
                        D = D - (OrTw(OrNo) - OrElev(OrNo))
                        If D < 0 Then D = 0
                    End If
                    ComputeOrQ(D)
                    OrQ(OrNo, 0) = Qq : OrHead(OrNo, 0) = D
                    OrVel(OrNo, 0) = OrQ(OrNo, 0) / OrArea(OrNo, 0)
                Else
                    Qq = 0.0 : OrQ(OrNo, 0) = 0.0 : OrHead(OrNo, 0) = 0.0 : OrVel(OrNo, 0) = 0.0 : OrArea(OrNo, 0) = 0.0
                End If

            ' For methods 1 and 3 the flow is already known, so the head is solved from OrQ.
            Case 1, 3
                Dim Hmax = OrMaxHd(OrNo)
                ComputeAreaOr()
                If OrArea(OrNo, 0) > 0 Then
                    ComputeOrH(OrQ(OrNo, 0))
                    OrVel(OrNo, 0) = OrQ(OrNo, 0) / OrArea(OrNo, 0)
                Else
                    OrHead(OrNo, 0) = 0 : OrVel(OrNo, 0) = 0.0 : OrArea(OrNo, 0) = 0.0
                End If
                ' The head found is compared with OrMaxHd. If it is larger, the user is told and
                ' ErrorCalcStop is set for the caller.
                If OrHead(OrNo, 0) > Hmax Then
                    Msg = "Computed Head exceeded the Maximum Head specified. Try smaller Q or increase Maximum Head Elevation."
                    MessageBox.Show(Msg, "Calculation Error for Q = " & Format(OrQ(OrNo, 0), UnitFormat) & " " & UnitQ, MessageBoxButton.OK, MessageBoxImage.Information)
                    ErrorCalcStop = True
                End If

            Case 2
                ' Method 2 ignores the head passed in and uses the stored known head.
                D = OrKnownD(OrNo)
                ComputeAreaOr()
                If OrArea(OrNo, 0) > 0 Then
                    ComputeOrQ(D)
                    OrQ(OrNo, 0) = Qq : OrHead(OrNo, 0) = D
                    OrVel(OrNo, 0) = OrQ(OrNo, 0) / OrArea(OrNo, 0)
                Else
                    OrHead(OrNo, 0) = 0 : OrVel(OrNo, 0) = 0.0 : OrArea(OrNo, 0) = 0.0
                End If

        End Select


    End Sub
    ''' <summary>
    ''' Dimensions are divided by InchesPerFt. Type 1 is a circle, type 2 is OrDia times OrSpan, and
    ''' type 3 is a circle multiplied by the hole count.
    ''' </summary>
    Public Sub ComputeAreaOr()
        Select Case OrType(OrNo)
            Case 1
                OrArea(OrNo, 0) = Math.PI * (OrDia(OrNo) / InchesPerFt) ^ 2 / 4

            Case 2
                OrArea(OrNo, 0) = (OrDia(OrNo) / InchesPerFt) * OrSpan(OrNo) / InchesPerFt

            Case 3
                OrArea(OrNo, 0) = Math.PI * (OrDia(OrNo) / InchesPerFt) ^ 2 / 4
                OrArea(OrNo, 0) = OrArea(OrNo, 0) * OrHoles(OrNo)
        End Select
    End Sub
    ''' <summary>
    ''' For types 1 and 2, Q is C times A times the square root of 2gH.
    ''' </summary>
    Sub ComputeOrQ(Ho As Single)
        Select Case OrType(OrNo)
            Case 1, 2
                Qq = OrCoeff(OrNo) * OrArea(OrNo, 0) * Math.Sqrt(2 * Gravity * Ho)
            Case 3
                ' For type 3, Q = (2/3) times C times A times sqrt(2g) times H^1.5, divided by
                ' OrHt.
                Qq = OrCoeff(OrNo) * 2 * OrArea(OrNo, 0) * Math.Sqrt(2 * Gravity)
                Qq = Qq / (3 * OrHt(OrNo))
                Qq = Qq * Ho ^ 1.5
        End Select

    End Sub
    ''' <summary>
    ''' Solves the two flow formulas for head instead. For types 1 and 2, H = (Q/(C·A))² / (2g), so
    ''' Q/(C·A) = 8 gives 64/(2·Gravity).
    ''' </summary>
    Sub ComputeOrH(Q As Single)
        Dim H As Single = 0.0
        ' A zero coefficient would mean dividing by zero, so it is replaced by the default
        ' OrificeCoefficient and stored.
        If OrCoeff(OrNo) = 0 Then OrCoeff(OrNo) = OrificeCoefficient
        Select Case OrType(OrNo)
            Case 1, 2
                H = (Q / (OrCoeff(OrNo) * OrArea(OrNo, 0))) ^ 2
                H = H / (2 * Gravity)
                OrHead(OrNo, 0) = H
            Case 3
                Dim Faktor As Single = 0.0
                Faktor = OrCoeff(OrNo) * 2 * OrArea(OrNo, 0) * Math.Sqrt(2 * Gravity)
                Faktor = Faktor / (3 * OrHt(OrNo))
                ' An exponent of 0.667 approximately undoes the 1.5 power in ComputeOrQ.
                H = (Q / Faktor) ^ 0.667
                OrHead(OrNo, 0) = H
        End Select
    End Sub

End Module
