Imports System.Deployment.Application
Imports System.Security.AccessControl
Imports C1.WPF.C1Chart
Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' End-cap storage and length are set by GetChamberSpecs. After a metric call they hold the
    ''' converted values, not the catalog ones.
    ''' </summary>
    Dim EndCapStor As Single
    Dim EndCapLen As Single

    ''' <summary>
    ''' Loads the catalog data for ModelIndex into the underground system at index Rno. Index 0
    ''' clears the selection and 1 to 33 pick a model. Rise, span, length and storage are always
    ''' overwritten. Spacing, cover, sides and ends are filled only while they are still zero, so
    ''' values the user entered survive a model change.
    ''' </summary>
    Public Sub GetChamberSpecs(ModelIndex As Integer) 'ChamberSpecs setting subroutine
        Dim Metric As Boolean
        ' Metric is never changed after this line, so Case Metric below matches whenever GoMetric
        ' is True.
        Metric = True
        Dim ChRise, ChSpan, ChLen, ChStor, SolidHt, SolidSpan, VoidSp As Single
        Dim NoSides, NoEnds As Integer
        NoSides = 12
        NoEnds = 12
        ' Reset on every call so a Box ratio such as 0.955 does not carry over to an Arch model
        ' picked later.
        Chvoids = 1
        ' An index outside 0 to 33 matches no case. The dimensions are then written as zero, while
        ' UGShape, the title and the end-cap fields keep their previous values.
        Select Case ModelIndex
            Case 0 'Invalid model selected
                ChRise = 0
                ChSpan = 0
                ChLen = 0
                ChStor = 0
                SolidHt = 0
                SolidSpan = 0
                VoidSp = 0
                ' With no sides or ends the zero-only fill below leaves UGSides and UGEnds
                ' unchanged if they are already zero.
                NoSides = 0
                NoEnds = 0
                EndCapStor = 0
                EndCapLen = 0
                ' Case 0 does not set UGShape, so the previous shape remains.
                ChChartTitle = "Please choose a chamber model."
            Case 1 'Cultec CT100
                UGShape(Rno) = "Arch"
                ChRise = 12.5 : ChSpan = 36 : ChLen = 7.5 : ChStor = 14 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 4
                EndCapStor = 0
                EndCapLen = 0
                ' Convert.ToChar(174) is the Unicode registered sign.
                ChChartTitle = "Cultec Contractor" & System.Convert.ToChar(174) & " 100HD Chamber"
            Case 2 'Cultec R-100
                UGShape(Rno) = "Arch"
                ChRise = 18.5 : ChSpan = 33 : ChLen = 10.25 : ChStor = 27.16 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 6
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "Cultec Recharger" & System.Convert.ToChar(174) & " 150XLHD Chamber"
            Case 3 'Cultec R-200
                UGShape(Rno) = "Arch"
                ChRise = 26.5 : ChSpan = 47 : ChLen = 7 : ChStor = 42.55 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 5
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "Cultec Recharger" & System.Convert.ToChar(174) & " 280HD Chamber"
            Case 4 'Cultec R-330
                UGShape(Rno) = "Arch"
                ChRise = 30.5 : ChSpan = 52 : ChLen = 7 : ChStor = 52.21 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 6
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "Cultec Recharger" & System.Convert.ToChar(174) & " 330XLHD Chamber"
            Case 5 'Cultec HD902
                UGShape(Rno) = "Arch"
                ChRise = 48 : ChSpan = 78 : ChLen = 3.67 : ChStor = 64.75 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 9
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "Cultec Recharger" & System.Convert.ToChar(174) & " 902HD Chamber"
            Case 6 'StormKeeper SK75
                UGShape(Rno) = "Arch"
                ChRise = 29.7 : ChSpan = 51 : ChLen = 7.08 : ChStor = 46.4 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 6
                EndCapStor = 2.73 : EndCapLen = 11.4
                ' Chr maps 153 through the system ANSI code page. Under Windows-1252 this gives
                ' the trademark sign, but other code pages may give a different character.
                ChChartTitle = "StormKeeper" & Chr(153) & " SK75 Chamber"
            Case 7 'StormKeeper SK180
                UGShape(Rno) = "Arch"
                ChRise = 45.5 : ChSpan = 77.8 : ChLen = 7.1 : ChStor = 113.6 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 8
                EndCapStor = 22.4 : EndCapLen = 30.1
                ChChartTitle = "StormKeeper" & Chr(153) & " SK180 Chamber"
            Case 8 'StormTech SC-160LP
                UGShape(Rno) = "Arch"
                ChRise = 12 : ChSpan = 25 : ChLen = 7.12 : ChStor = 6.85 : SolidHt = 6 : SolidSpan = 4 : VoidSp = 6
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTech" & System.Convert.ToChar(174) & " SC-160LP Chamber"
            Case 9 'StormTech SC-310
                UGShape(Rno) = "Arch"
                ChRise = 16 : ChSpan = 34 : ChLen = 7.12 : ChStor = 14.7 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 6
                EndCapStor = 0 : EndCapLen = 6
                ChChartTitle = "StormTech" & System.Convert.ToChar(174) & " SC-310" & Chr(153) & " Chamber"
            Case 10 'StormTech SC-740
                UGShape(Rno) = "Arch"
                ChRise = 30 : ChSpan = 51 : ChLen = 7.12 : ChStor = 45.9 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 6
                EndCapStor = 0 : EndCapLen = 8
                ChChartTitle = "StormTech" & System.Convert.ToChar(174) & " SC-740" & Chr(153) & " Chamber"
            Case 11 'StormTech SC-780
                UGShape(Rno) = "Arch"
                ChRise = 30 : ChSpan = 51 : ChLen = 7.12 : ChStor = 46.2 : SolidHt = 6 : SolidSpan = 9 : VoidSp = 6
                EndCapStor = 0 : EndCapLen = 8
                ChChartTitle = "StormTech" & System.Convert.ToChar(174) & " SC-780" & Chr(153) & " Chamber"
            Case 12 'StormTech MC-3500
                UGShape(Rno) = "Arch"
                ChRise = 45 : ChSpan = 77 : ChLen = 7.17 : ChStor = 109.9 : SolidHt = 12 : SolidSpan = 9 : VoidSp = 9
                EndCapStor = 15.6 : EndCapLen = 26.5
                ChChartTitle = "StormTech" & System.Convert.ToChar(174) & " MC-3500" & Chr(153) & " Chamber"
            Case 13 'StormTech MC-4500
                UGShape(Rno) = "Arch"
                ChRise = 60 : ChSpan = 100 : ChLen = 4.02 : ChStor = 106.5 : SolidHt = 12 : SolidSpan = 9 : VoidSp = 9
                EndCapStor = 35.7 : EndCapLen = 30.7
                ChChartTitle = "StormTech" & System.Convert.ToChar(174) & " MC-4500" & Chr(153) & " Chamber"
            Case 14 'Triton S-29
                UGShape(Rno) = "Arch"
                ChRise = 36 : ChSpan = 59 : ChLen = 2.91 : ChStor = 29 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 7.5
                EndCapStor = 2.13 : EndCapLen = 3
                ChChartTitle = "Triton S-29 Stormwater Chamber"
            Case 15 'Triton S22
                UGShape(Rno) = "Arch"
                ChRise = 35 : ChSpan = 55 : ChLen = 2.5 : ChStor = 23.2 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 6
                EndCapStor = 3.91 : EndCapLen = 6
                ChChartTitle = "Triton S-22 Stormwater Chamber"
            Case 16 'Triton C-10
                UGShape(Rno) = "Arch"
                ChRise = 25 : ChSpan = 40 : ChLen = 2.67 : ChStor = 9.8 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 7.5
                EndCapStor = 1.21 : EndCapLen = 3
                ChChartTitle = "Triton C-10 Stormwater Chamber"
            Case 17 'Triton M-6
                UGShape(Rno) = "Arch"
                ChRise = 17.5 : ChSpan = 34 : ChLen = 2.67 : ChStor = 5.6 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 7.5
                EndCapStor = 0.6 : EndCapLen = 3
                ChChartTitle = "Triton M-6 Stormwater Chamber"
            Case 18 'Prinsco HS75
                UGShape(Rno) = "Arch"
                ChRise = 30 : ChSpan = 51 : ChLen = 7.08 : ChStor = 46.4 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 6
                EndCapStor = 5.8 : EndCapLen = 20.4
                ChChartTitle = "Prinsco HydroStor" & Chr(153) & " HS75 Chamber"
            Case 19 'Prinsco HydroStor HS180
                UGShape(Rno) = "Arch"
                ChRise = 45.5 : ChSpan = 78 : ChLen = 7.1 : ChStor = 113.6 : SolidHt = 12 : SolidSpan = 9 : VoidSp = 8
                EndCapStor = 19 : EndCapLen = 21.7
                ChChartTitle = "Prinsco HydroStor" & Chr(153) & " HS180 Chamber"
            Case 20 'EPG StormChamber SC-34
                UGShape(Rno) = "Arch"
                ChRise = 34 : ChSpan = 60 : ChLen = 7.58 : ChStor = 75 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 9
                EndCapStor = 0 : EndCapLen = 6
                ChChartTitle = "StormChamber" & System.Convert.ToChar(174) & " SC-34 Chamber"
            Case 21 'EPG StormChamber SC-44
                UGShape(Rno) = "Arch"
                ChRise = 44 : ChSpan = 78 : ChLen = 6.42 : ChStor = 106 : SolidHt = 12 : SolidSpan = 9 : VoidSp = 9
                EndCapStor = 0 : EndCapLen = 7
                ChChartTitle = "StormChamber" & System.Convert.ToChar(174) & " SC-44 Chamber"
            Case 22 'ChamberMaxx
                UGShape(Rno) = "Arch"
                ChRise = 30.3 : ChSpan = 51.4 : ChLen = 7.12 : ChStor = 47.2 : SolidHt = 6 : SolidSpan = 6 : VoidSp = 6
                EndCapStor = 1 : EndCapLen = 7
                ChChartTitle = "Contech ChamberMaxx" & System.Convert.ToChar(174)
            Case 23 'Brentwood ST-18
                UGShape(Rno) = "Box"
                ' Box models use VoidSp 0, so the spacing fill leaves UGSpacing at zero. A later
                ' Arch model will then supply its own spacing.
                ChRise = 18 : ChSpan = 18 : ChLen = 3 : ChStor = 6.45 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " ST-18"
                ' Only Box models set a void ratio below 1.
                Chvoids = 0.955
            Case 24 'Brentwood ST-24
                UGShape(Rno) = "Box"
                ChRise = 24 : ChSpan = 18 : ChLen = 3 : ChStor = 8.64 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " ST-24"
                Chvoids = 0.96
            Case 25 'Brentwood ST-30
                UGShape(Rno) = "Box"
                ChRise = 30 : ChSpan = 18 : ChLen = 3 : ChStor = 10.86 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " ST-30"
                Chvoids = 0.965
            Case 26 'Brentwood ST-33
                UGShape(Rno) = "Box"
                ChRise = 33 : ChSpan = 18 : ChLen = 3 : ChStor = 11.99 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " ST-33"
                Chvoids = 0.969
            Case 27 'Brentwood ST-36
                UGShape(Rno) = "Box"
                ChRise = 36 : ChSpan = 18 : ChLen = 3 : ChStor = 13.1 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " ST-36"
                Chvoids = 0.97
            Case 28 'Brentwood ST-42 (ST-42-1824)
                UGShape(Rno) = "Box"
                ChRise = 42 : ChSpan = 18 : ChLen = 3 : ChStor = 15.1 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " 42 (18/24 Stacked)"
                Chvoids = 0.959
            Case 29 'Brentwood ST-48 (ST-48-1830)
                UGShape(Rno) = "Box"
                ChRise = 48 : ChSpan = 18 : ChLen = 3 : ChStor = 17.31 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " 48 (18/30 Stacked)"
                Chvoids = 0.962
            Case 30 'Brentwood ST-54 (ST-54-1836)
                UGShape(Rno) = "Box"
                ChRise = 54 : ChSpan = 18 : ChLen = 3 : ChStor = 19.55 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " 54 (18/36 Stacked)"
                Chvoids = 0.965
            Case 31 'Brentwood ST-60 (ST-60-2436)
                UGShape(Rno) = "Box"
                ChRise = 60 : ChSpan = 18 : ChLen = 3 : ChStor = 21.74 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " 60 (24/36 Stacked)"
                Chvoids = 0.966
            Case 32 'Brentwood ST-66 (ST-66-3036)
                UGShape(Rno) = "Box"
                ChRise = 66 : ChSpan = 18 : ChLen = 3 : ChStor = 23.96 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " 66 (30/36 Stacked)"
                Chvoids = 0.968
            Case 33 'Brentwood ST-72 (ST-72-3636)
                UGShape(Rno) = "Box"
                ChRise = 72 : ChSpan = 18 : ChLen = 3 : ChStor = 26.2 : SolidHt = 12 : SolidSpan = 6 : VoidSp = 0
                EndCapStor = 0 : EndCapLen = 0
                ChChartTitle = "Brentwood StormTank" & System.Convert.ToChar(174) & " 72 (36/36 Stacked)"
                Chvoids = 0.97
        End Select
        If GoMetric = False Then
            'Imperial
            UGRise(Rno) = ChRise
            UGSpan(Rno) = ChSpan
            UGLength(Rno) = ChLen
            UGChStor(Rno) = ChStor
            ' A zero test stands for "not yet set", so a user value of zero is replaced by the
            ' catalog default on the next call.
            If UGSpacing(Rno) = 0 Then UGSpacing(Rno) = VoidSp
            If UGAbove(Rno) = 0 Then UGAbove(Rno) = SolidHt
            ' The UGBelow default is taken from SolidSpan.
            If UGBelow(Rno) = 0 Then UGBelow(Rno) = SolidSpan
            If UGSides(Rno) = 0 Then UGSides(Rno) = NoSides
            If UGEnds(Rno) = 0 Then UGEnds(Rno) = NoEnds
        Else
            'Metric
            Select Case GoMetric
                Case Metric
                    ' Rise, span, spacing, cover, sides and ends share the SIIntensity factor.
                    ' Length uses SIFeetFactor and storage uses SIQFactor. A new model must keep
                    ' these groupings or its units will not match. CInt rounds to the nearest
                    ' whole number with ties to even, so 2.5 becomes 2 and 3.5 becomes 4.
                    UGRise(Rno) = CInt(ChRise * SIIntensity)
                    UGSpan(Rno) = CInt(ChSpan * SIIntensity)
                    ' Length and storage are not rounded, so they keep their fractional metric
                    ' values.
                    UGLength(Rno) = ChLen * SIFeetFactor
                    UGChStor(Rno) = ChStor * SIQFactor
                    If UGSpacing(Rno) = 0 Then UGSpacing(Rno) = CInt(VoidSp * SIIntensity)
                    If UGAbove(Rno) = 0 Then UGAbove(Rno) = CInt(SolidHt * SIIntensity)
                    If UGBelow(Rno) = 0 Then UGBelow(Rno) = CInt(SolidSpan * SIIntensity)
                    ' NoSides is scaled with the same factor as the inch dimensions, so the
                    ' default of 12 becomes CInt(12 * SIIntensity).
                    If UGSides(Rno) = 0 Then UGSides(Rno) = CInt(NoSides * SIIntensity)
                    If UGEnds(Rno) = 0 Then UGEnds(Rno) = CInt(NoEnds * SIIntensity)
                    ' The fields are converted in place. Every matched case resets them first, so
                    ' a matched model is converted only once.
                    EndCapStor = EndCapStor * SIQFactor
                    EndCapLen = EndCapLen * SIFeetFactor
            End Select
        End If
    End Sub


End Class
