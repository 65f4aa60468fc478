' Fills the current row's underground chamber figures from a fixed catalog of models picked by an
' integer index, and converts them when GoMetric is on. GetChamberSpecs first stages the chosen
' model's numbers in locals. It writes the shape, end-cap figures, chart title and Chvoids
' straight into shared fields. It then copies the locals into the per-row arrays at index Rno.
' Rise, span, length and storage are always overwritten, while spacing, above, below, sides and
' ends are filled only where the row still holds zero. Rno, GoMetric and the SI factors are read
' here and never set, so the caller must set them first.
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF
Imports System.Windows
Imports System.Windows.Controls
Imports System.Math
Imports Microsoft.VisualBasic
Partial Public Class PondDesignWindow
    Inherits Window
#Region "Public Variables"


#End Region
#Region "Chamber Specs"
    ''' <summary>
    ''' Index 0 is the placeholder and 1 through 37 are catalog models. Any other index matches no
    ''' Case, so the locals stay zero, cSides and cEnds stay 12, and UGShape, EndCapStor, EndCapLen
    ''' and ChChartTitle keep what the previous call left. Because rise, span, length and storage
    ''' are written unconditionally afterwards, an out-of-range index sets them to zero for the row.
    ''' </summary>
    Public Sub GetChamberSpecs(ByVal ModelIndex As Integer)

        ' GoImperial is never reassigned, so the later ElseIf only compares GoMetric against True.
        Dim GoImperial As Boolean = True
        ' Per-model figures are staged here in catalog units and reach the shared arrays only
        ' after the Select, where the unit branch decides whether to scale them; Single keeps
        ' decimals such as 7.12 or 113.6.
        Dim UGRiseLocal, UGSpanLocal, UGLengthLocal, UGStorLocal, UGSpacinglocal, UGaboveLocal, UGbelowLocal As Single
        ' cSides and cEnds stay 12 for every catalog model; only the placeholder case sets them to
        ' 0, so a row with no model chosen gets no side or end default.
        Dim cSides As Integer = 12
        Dim cEnds As Integer = 12
        ' Resetting Chvoids to 1 on each call keeps a Box model's fraction from an earlier call
        ' from carrying over to an Arch model; only cases 23 through 33 set it below 1.
        Chvoids = 1
        ' Every model case sets UGShape(Rno), all seven locals, EndCapStor, EndCapLen and
        ' ChChartTitle; a case that skipped a shared field would leave the previous call's value
        ' in place.
        Select Case ModelIndex
            ' The placeholder clears every figure but does not touch UGShape(Rno), so the row
            ' keeps the shape of the model chosen last.
            Case 0
                'Please choose a chamber model...

                UGRiseLocal = 0
                UGSpanLocal = 0
                UGLengthLocal = 0
                UGStorLocal = 0
                UGaboveLocal = 0
                UGbelowLocal = 0
                UGSpacinglocal = 0
                cSides = 0
                cEnds = 0
                ' The end-cap fields are not indexed by Rno, so each call replaces them for
                ' whichever row is current.
                EndCapStor = 0
                EndCapLen = 0
                ' ChChartTitle carries the prompt text here in place of a model name.
                ChChartTitle = "Please choose a chamber model."

            Case 1
                'Cultec Contractor 100
                UGShape(Rno) = "Arch"
                ' Rise and span share a unit with spacing, above, below, sides and ends, since the
                ' metric branch scales all of them by SIIntensity, whereas length is scaled by
                ' SIFeetFactor.
                UGRiseLocal = 12.5
                UGSpanLocal = 36
                UGLengthLocal = 7.5
                ' UGStorLocal is the per-chamber storage figure; it and EndCapStor are the only
                ' values scaled by SIQFactor.
                UGStorLocal = 14
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 4
                ' Zero for both end-cap fields gives the model no end-cap figures; other models
                ' set one or both.
                EndCapStor = 0
                EndCapLen = 0
                ' Convert.ToChar turns the numeric code into a single character that is
                ' concatenated into the title text.
                ChChartTitle = "Cultec Contractor" & Convert.ToChar(174) & " 100HD Chamber"

            Case 2
                'Cultec Recharger 150
                UGShape(Rno) = "Arch"
                UGRiseLocal = 18.5
                UGSpanLocal = 33
                UGLengthLocal = 10.25
                UGStorLocal = 27.16
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 6
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "Cultec Recharger" & Convert.ToChar(174) & " 150XLHD Chamber"
            Case 3
                'Cultec Recharger 280
                UGShape(Rno) = "Arch"
                UGRiseLocal = 26.5
                UGSpanLocal = 47
                UGLengthLocal = 7
                UGStorLocal = 42.55
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 5
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "Cultec Recharger" & Convert.ToChar(174) & " 280HD Chamber"
            Case 4
                'Cultec Recharger 300
                UGShape(Rno) = "Arch"
                UGRiseLocal = 30
                UGSpanLocal = 51
                UGLengthLocal = 7.08
                UGStorLocal = 46.27
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 6
                ' Case 4 is the first entry with nonzero end-cap figures: 2.66 and 9.6 are kept as
                ' given on the imperial path and multiplied by SIQFactor and SIFeetFactor
                ' respectively on the metric path.
                EndCapStor = 2.66
                EndCapLen = 9.6
                ChChartTitle = "Cultec Recharger" & Convert.ToChar(174) & " 300HD Chamber"
            Case 5
                'Cultec Recharger 902
                UGShape(Rno) = "Arch"
                UGRiseLocal = 48
                UGSpanLocal = 78
                UGLengthLocal = 3.67
                UGStorLocal = 63.47
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 9
                EndCapStor = 18.02
                EndCapLen = 24
                ChChartTitle = "Cultec Recharger" & Convert.ToChar(174) & " 902HD Chamber"
            Case 6
                'StormKeeper SK75
                UGShape(Rno) = "Arch"
                UGRiseLocal = 29.7
                UGSpanLocal = 51
                UGLengthLocal = 7.08
                UGStorLocal = 46.4
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 6
                EndCapStor = 2.73
                EndCapLen = 11.4
                ChChartTitle = "StormKeeper" & Convert.ToChar(8482) & " SK75 Chamber"
            Case 7
                'StormKeeper SK180
                UGShape(Rno) = "Arch"
                ' Cases 7 and 19 share rise 45.5, length 7.1 and storage 113.6 but differ in span
                ' (77.8 versus 78), above/below defaults and end-cap figures, so each index has to
                ' be read on its own.
                UGRiseLocal = 45.5
                UGSpanLocal = 77.8
                UGLengthLocal = 7.1
                UGStorLocal = 113.6
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 8
                EndCapStor = 22.4
                EndCapLen = 30.1
                ChChartTitle = "StormKeeper" & Convert.ToChar(8482) & " SK180 Chamber"
            Case 8
                'StormTech SC-160LP
                UGShape(Rno) = "Arch"
                UGRiseLocal = 12
                UGSpanLocal = 25
                UGLengthLocal = 7.12
                UGStorLocal = 6.85
                UGaboveLocal = 6
                ' The below default differs from the above default here (4 versus 6); the two stay
                ' separate all the way into UGBelow and UGAbove.
                UGbelowLocal = 4
                UGSpacinglocal = 6
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " SC-160LP Chamber"
            Case 9
                'StormTech SC-310
                UGShape(Rno) = "Arch"
                UGRiseLocal = 16
                UGSpanLocal = 34
                UGLengthLocal = 7.12
                UGStorLocal = 14.7
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 6
                EndCapStor = 0
                ' EndCapLen can be nonzero while EndCapStor is zero, as here (6 and 0), so code
                ' reading these fields cannot infer one from the other.
                EndCapLen = 6
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " SC-310" & Convert.ToChar(8482) & " Chamber"
            Case 10
                'StormTech SC-740
                UGShape(Rno) = "Arch"
                UGRiseLocal = 30
                UGSpanLocal = 51
                UGLengthLocal = 7.12
                UGStorLocal = 45.9
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 6
                EndCapStor = 0
                EndCapLen = 8
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " SC-740" & Convert.ToChar(8482) & " Chamber"
            Case 11
                'StormTech SC-780
                UGShape(Rno) = "Arch"
                UGRiseLocal = 30
                UGSpanLocal = 51
                UGLengthLocal = 7.12
                UGStorLocal = 46.2
                UGaboveLocal = 6
                UGbelowLocal = 9
                UGSpacinglocal = 6
                EndCapStor = 0
                EndCapLen = 8
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " SC-780" & Convert.ToChar(8482) & " Chamber"
            Case 12
                'Storm Tech MC-3500
                UGShape(Rno) = "Arch"
                UGRiseLocal = 45
                UGSpanLocal = 77
                UGLengthLocal = 7.17
                UGStorLocal = 109.9
                ' Larger models raise the above default to 12 and below to 9; these act only as
                ' defaults and give way to any nonzero value the row already holds.
                UGaboveLocal = 12
                UGbelowLocal = 9
                UGSpacinglocal = 9
                EndCapStor = 15.6
                EndCapLen = 26.5
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " MC-3500" & Convert.ToChar(8482) & " Chamber"
            Case 13
                'Storm Tech MC-4500
                UGShape(Rno) = "Arch"
                UGRiseLocal = 60
                UGSpanLocal = 100
                UGLengthLocal = 4.02
                UGStorLocal = 106.5
                UGaboveLocal = 12
                UGbelowLocal = 9
                UGSpacinglocal = 9
                EndCapStor = 35.7
                EndCapLen = 30.7
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " MC-4500" & Convert.ToChar(8482) & " Chamber"
            Case 14
                'Xerxes S-29B
                UGShape(Rno) = "Arch"
                UGRiseLocal = 37.27
                UGSpanLocal = 61.76
                UGLengthLocal = 2.78
                UGStorLocal = 27.8
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 5
                EndCapStor = 1.03
                EndCapLen = 6
                ChChartTitle = "Xerxes S-29B Stormwater Chamber"
            Case 15
                'Xerxes S-22
                UGShape(Rno) = "Arch"
                UGRiseLocal = 35
                UGSpanLocal = 55
                UGLengthLocal = 2.5
                UGStorLocal = 23.2
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 6
                EndCapStor = 3.91
                EndCapLen = 6
                ChChartTitle = "Xerxes S-22 Stormwater Chamber"
            Case 16
                'Xerxes C-10
                UGShape(Rno) = "Arch"
                UGRiseLocal = 25
                UGSpanLocal = 40
                UGLengthLocal = 2.67
                UGStorLocal = 9.8
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 7.5
                EndCapStor = 1.21
                EndCapLen = 3
                ChChartTitle = "Xerxes C-10 Stormwater Chamber"
            Case 17
                'Xerxes M-6
                UGShape(Rno) = "Arch"
                UGRiseLocal = 17.5
                UGSpanLocal = 34
                UGLengthLocal = 2.67
                UGStorLocal = 5.6
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 7.5
                EndCapStor = 0.6
                EndCapLen = 3
                ChChartTitle = "Xerxes M-6 Stormwater Chamber"
            Case 18
                'Prinsco HydroStor HS75
                UGShape(Rno) = "Arch"
                UGRiseLocal = 30
                UGSpanLocal = 51
                UGLengthLocal = 7.08
                UGStorLocal = 46.4
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 6
                EndCapStor = 5.8
                EndCapLen = 20.4
                ChChartTitle = "Prinsco HydroStor" & Convert.ToChar(8482) & " HS75 Chamber"
            Case 19
                'Prinsco HydroStor180
                UGShape(Rno) = "Arch"
                UGRiseLocal = 45.5
                UGSpanLocal = 78
                UGLengthLocal = 7.1
                UGStorLocal = 113.6
                UGaboveLocal = 12
                UGbelowLocal = 9
                UGSpacinglocal = 8
                EndCapStor = 19
                EndCapLen = 21.7
                ChChartTitle = "Prinsco HydroStor" & Convert.ToChar(8482) & " HS180 Chamber"
            Case 20
                'StormChamber SC-34
                UGShape(Rno) = "Arch"
                UGRiseLocal = 34
                UGSpanLocal = 60
                UGLengthLocal = 7.58
                UGStorLocal = 75
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 9
                EndCapStor = 0
                EndCapLen = 6
                ChChartTitle = "StormChamber" & Convert.ToChar(174) & " SC-34 Chamber"
            Case 21
                'StormChamber SC-44
                UGShape(Rno) = "Arch"
                UGRiseLocal = 44
                UGSpanLocal = 78
                UGLengthLocal = 6.42
                UGStorLocal = 106
                UGaboveLocal = 12
                UGbelowLocal = 9
                UGSpacinglocal = 9
                EndCapStor = 0
                EndCapLen = 7
                ChChartTitle = "StormChamber" & Convert.ToChar(174) & " SC-44 Chamber"
            Case 22
                'ChamberMaxx
                UGShape(Rno) = "Arch"
                UGRiseLocal = 30.3
                UGSpanLocal = 51.4
                UGLengthLocal = 7.12
                UGStorLocal = 47.2
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 6
                EndCapStor = 1.0
                EndCapLen = 7
                ChChartTitle = "Contech ChamberMaxx" & Convert.ToChar(174)

            Case 23
                'StormTank Module25 ST18
                UGShape(Rno) = "Box"
                UGRiseLocal = 18
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 6.54
                UGaboveLocal = 12
                UGbelowLocal = 6
                ' The spacing default is 0 for Box modules, so a row whose UGSpacing is still 0
                ' stays 0 after the fill step, while a nonzero spacing left by an earlier Arch
                ' model is kept.
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25 ST-18"
                ' Chvoids is set only by Box models and, unlike the chamber figures, is not
                ' touched by the metric branch.
                Chvoids = 0.955
            Case 24
                'StormTank Module25 ST24
                UGShape(Rno) = "Box"
                UGRiseLocal = 24
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 8.64
                UGaboveLocal = 12
                UGbelowLocal = 6
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25 ST-24"
                Chvoids = 0.96
            Case 25
                'StormTank Module25 ST30
                UGShape(Rno) = "Box"
                UGRiseLocal = 30
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 10.86
                UGaboveLocal = 12
                UGbelowLocal = 6
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25 ST-30"
                Chvoids = 0.965
            Case 26
                'StormTank Module25 ST33
                UGShape(Rno) = "Box"
                UGRiseLocal = 33
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 11.99
                UGaboveLocal = 12
                UGbelowLocal = 6
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25 ST-33"
                Chvoids = 0.969
            Case 27
                'StormTank Module25 ST36
                UGShape(Rno) = "Box"
                UGRiseLocal = 36
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 13.1
                UGaboveLocal = 12
                UGbelowLocal = 6
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25 ST-36"
                Chvoids = 0.97
            Case 28
                'StormTank Module25 ST42
                UGShape(Rno) = "Box"
                UGRiseLocal = 42
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 15.1
                UGaboveLocal = 12
                UGbelowLocal = 6
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ' The stacked entries in cases 28 through 33 carry their own storage figures
                ' rather than sums of the single modules, e.g. 15.1 here against 6.54 + 8.64 =
                ' 15.18 for cases 23 and 24.
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25, 42 (18/24 Stacked)"
                Chvoids = 0.959
            Case 29
                'StormTank Module25 ST48
                UGShape(Rno) = "Box"
                UGRiseLocal = 48
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 17.31
                UGaboveLocal = 12
                UGbelowLocal = 6
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25, 48 (18/30 Stacked)"
                Chvoids = 0.962
            Case 30
                'StormTank Module25 ST54
                UGShape(Rno) = "Box"
                UGRiseLocal = 54
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 19.55
                UGaboveLocal = 12
                UGbelowLocal = 6
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25, 54 (18/36 Stacked)"
                Chvoids = 0.965
            Case 31
                'StormTank Module25 ST60
                UGShape(Rno) = "Box"
                UGRiseLocal = 60
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 21.74
                UGaboveLocal = 12
                UGbelowLocal = 6
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25, 60 (24/36 Stacked)"
                Chvoids = 0.966
            Case 32
                'StormTank Module25 ST66
                UGShape(Rno) = "Box"
                UGRiseLocal = 66
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 23.96
                UGaboveLocal = 12
                UGbelowLocal = 6
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25, 66 (30/36 Stacked)"
                Chvoids = 0.968
            Case 33
                'StormTank Module25 ST72
                UGShape(Rno) = "Box"
                UGRiseLocal = 72
                UGSpanLocal = 18
                UGLengthLocal = 3
                UGStorLocal = 26.2
                UGaboveLocal = 12
                UGbelowLocal = 6
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25, 72 (36/36 Stacked)"
                Chvoids = 0.97
            ' Case numbers are not grouped by maker: 34 through 37 add more Arch models after the
            ' Box block, so the index is a list position and nothing more.
            Case 34
                'Cultec Recharger 180
                UGShape(Rno) = "Arch"
                UGRiseLocal = 20.5
                UGSpanLocal = 36
                UGLengthLocal = 6.33
                UGStorLocal = 21.81
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 3
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "Cultec Recharger" & Convert.ToChar(174) & " 180HD Chamber"
            Case 35
                'Cultec Recharger 360
                UGShape(Rno) = "Arch"
                UGRiseLocal = 36
                UGSpanLocal = 60
                UGLengthLocal = 3.67
                UGStorLocal = 36.66
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 9
                EndCapStor = 6.46
                EndCapLen = 15
                ChChartTitle = "Cultec Recharger" & Convert.ToChar(174) & " 360HD Chamber"
            Case 36
                'Storm Tech MC-7200
                UGShape(Rno) = "Arch"
                UGRiseLocal = 61
                UGSpanLocal = 100
                UGLengthLocal = 6.59
                UGStorLocal = 175.9
                UGaboveLocal = 12
                UGbelowLocal = 9
                UGSpacinglocal = 9
                EndCapStor = 39.5
                EndCapLen = 32.8
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " MC-7200" & Convert.ToChar(8482) & " Chamber"
            Case 37
                'Storm Tech SC-800
                UGShape(Rno) = "Arch"
                UGRiseLocal = 33
                UGSpanLocal = 51
                UGLengthLocal = 7.12
                UGStorLocal = 50.6
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 6
                EndCapStor = 0
                EndCapLen = 12.2
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " SC-800" & Convert.ToChar(8482) & " Chamber"

        End Select

        ' On the imperial path the catalog figures are copied unchanged, and EndCapStor and
        ' EndCapLen keep exactly the values set in the Case.
        If (GoMetric = False) Then
            ' Rise, span, length and storage are always replaced, so picking a model overwrites
            ' any edits the row had to these four.
            UGRise(Rno) = UGRiseLocal
            UGSpan(Rno) = UGSpanLocal
            UGLength(Rno) = UGLengthLocal
            UGChStor(Rno) = UGStorLocal
            ' Spacing, above, below, sides and ends are filled only while still zero, so a value
            ' the row already holds survives a model change. For example, UGSpacing 8 stays 8 when
            ' case 4 (default 6) is chosen, and a value left by an earlier model is kept in the
            ' same way.
            If UGSpacing(Rno) = 0 Then UGSpacing(Rno) = UGSpacinglocal
            If UGAbove(Rno) = 0 Then UGAbove(Rno) = UGaboveLocal
            If UGBelow(Rno) = 0 Then UGBelow(Rno) = UGbelowLocal
            ' Because cSides and cEnds are 12 for every catalog model and 0 for the placeholder,
            ' an empty row gets 12 here unless no model is chosen.
            If UGSides(Rno) = 0 Then UGSides(Rno) = cSides
            If UGEnds(Rno) = 0 Then UGEnds(Rno) = cEnds

        ElseIf GoMetric = GoImperial Then
            ' CInt rounds halves to the even whole number, so scaled rise and span become
            ' integers; e.g. a product of 317.5 becomes 318 and 316.5 becomes 316.
            UGRise(Rno) = CInt(UGRiseLocal * SIIntensity)
            UGSpan(Rno) = CInt(UGSpanLocal * SIIntensity)
            ' Length is scaled by SIFeetFactor and kept fractional, unlike the CInt-rounded
            ' cross-section figures.
            UGLength(Rno) = UGLengthLocal * SIFeetFactor
            ' Storage is multiplied by SIQFactor without rounding, matching the end-cap storage
            ' scaling below.
            UGChStor(Rno) = UGStorLocal * SIQFactor
            ' Only the catalog default is converted; a nonzero value the row already holds is left
            ' as it is and not rescaled.
            If UGSpacing(Rno) = 0 Then UGSpacing(Rno) = CInt(UGSpacinglocal * SIIntensity)
            If UGAbove(Rno) = 0 Then UGAbove(Rno) = CInt(UGaboveLocal * SIIntensity)
            If UGBelow(Rno) = 0 Then UGBelow(Rno) = CInt(UGbelowLocal * SIIntensity)
            ' Sides and ends get the same SIIntensity scaling and CInt rounding as the other
            ' cross-section figures, so the 12 default becomes a whole metric number.
            If UGSides(Rno) = 0 Then UGSides(Rno) = CInt(cSides * SIIntensity)
            If UGEnds(Rno) = 0 Then UGEnds(Rno) = CInt(cEnds * SIIntensity)

            ' The end-cap fields are multiplied in place; they hold catalog values at this point
            ' only because the matching Case set them earlier in this same call, and the
            ' placeholder's zeros stay zero.
            EndCapStor *= SIQFactor
            EndCapLen *= SIFeetFactor
        End If
    End Sub
#End Region

End Class
