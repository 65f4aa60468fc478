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
    ''' Loads the specs of chamber model ModelIndex (0 to 37) into the row at Rno, so Rno must point
    ''' at the row being edited before the call. Rise, span, length and chamber storage are always
    ''' overwritten. Spacing, cover above and below, and side and end widths are written only where
    ''' the row still holds zero. An index outside 0 to 37 matches no case. The row then gets zeros
    ''' for rise, span, length and storage, and 12 for any empty side and end widths. Shape, chart
    ''' title and end-cap values keep whatever the previous call left.
    ''' </summary>
    Public Sub GetChamberSpecs(ByVal ModelIndex As Integer)

        ' Always True, so the ElseIf below runs exactly when GoMetric is True.
        Dim GoImperial As Boolean = True
        Dim UGRiseLocal, UGSpanLocal, UGLengthLocal, UGStorLocal, UGSpacinglocal, UGaboveLocal, UGbelowLocal As Single
        ' Default stone width at the sides and ends for every model; only case 0 sets them to
        ' zero. They pass through the same fill-if-zero rule as spacing, so a width already in the
        ' row is kept.
        Dim cSides As Integer = 12
        Dim cEnds As Integer = 12
        ' Reset on every call so that only the box modules, which set their own ratio, carry a
        ' value below 1. An arch chamber chosen after a box module does not inherit the box ratio.
        Chvoids = 1
        ' Indices are list positions, not grouped by maker: 34 to 37 come after the box modules.
        ' Renumbering a case changes which model an existing index selects.
        Select Case ModelIndex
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
                EndCapStor = 0
                EndCapLen = 0
                ' Case 0 does not set UGShape, so the row keeps its previous shape.
                ChChartTitle = "Please choose a chamber model."

            Case 1
                'Cultec Contractor 100
                UGShape(Rno) = "Arch"
                UGRiseLocal = 12.5
                UGSpanLocal = 36
                UGLengthLocal = 7.5
                UGStorLocal = 14
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 4
                EndCapStor = 0
                EndCapLen = 0
                ' Convert.ToChar(174) is the Unicode registered sign and does not depend on the
                ' system code page.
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
                ' Chr(153) goes through the system ANSI code page and gives the trademark sign
                ' only under Windows-1252. Under another code page the title shows a different
                ' character.
                ChChartTitle = "StormKeeper" & Chr(153) & " SK75 Chamber"
            Case 7
                'StormKeeper SK180
                UGShape(Rno) = "Arch"
                UGRiseLocal = 45.5
                UGSpanLocal = 77.8
                UGLengthLocal = 7.1
                UGStorLocal = 113.6
                UGaboveLocal = 6
                UGbelowLocal = 6
                UGSpacinglocal = 8
                EndCapStor = 22.4
                EndCapLen = 30.1
                ChChartTitle = "StormKeeper" & Chr(153) & " SK180 Chamber"
            Case 8
                'StormTech SC-160LP
                UGShape(Rno) = "Arch"
                UGRiseLocal = 12
                UGSpanLocal = 25
                UGLengthLocal = 7.12
                UGStorLocal = 6.85
                UGaboveLocal = 6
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
                EndCapLen = 6
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " SC-310" & Chr(153) & " Chamber"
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
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " SC-740" & Chr(153) & " Chamber"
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
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " SC-780" & Chr(153) & " Chamber"
            Case 12
                'Storm Tech MC-3500
                UGShape(Rno) = "Arch"
                UGRiseLocal = 45
                UGSpanLocal = 77
                UGLengthLocal = 7.17
                UGStorLocal = 109.9
                UGaboveLocal = 12
                UGbelowLocal = 9
                UGSpacinglocal = 9
                EndCapStor = 15.6
                EndCapLen = 26.5
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " MC-3500" & Chr(153) & " Chamber"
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
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " MC-4500" & Chr(153) & " Chamber"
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
                ChChartTitle = "Prinsco HydroStor" & Chr(153) & " HS75 Chamber"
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
                ChChartTitle = "Prinsco HydroStor" & Chr(153) & " HS180 Chamber"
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
                ' Box modules carry zero spacing. Because the fill below only writes into a zero
                ' field, a spacing left from an earlier arch model stays in the row.
                UGSpacinglocal = 0
                EndCapStor = 0
                EndCapLen = 0
                ChChartTitle = "StormTank" & Convert.ToChar(174) & " Module 25 ST-18"
                ' Only box modules set a void ratio below 1.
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
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " MC-7200" & Chr(153) & " Chamber"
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
                ChChartTitle = "StormTech" & Convert.ToChar(174) & " SC-800" & Chr(153) & " Chamber"

        End Select

        ' The two branches together cover both values of GoMetric. Rise, span, length and storage
        ' are copied unchanged here. The fill-if-zero checks compare against zero in whatever
        ' units the row already holds.
        If (GoMetric = False) Then
            UGRise(Rno) = UGRiseLocal
            UGSpan(Rno) = UGSpanLocal
            UGLength(Rno) = UGLengthLocal
            UGChStor(Rno) = UGStorLocal
            ' A nonzero value from an earlier model or from the user survives a model change, so
            ' switching chamber does not reset these five fields.
            If UGSpacing(Rno) = 0 Then UGSpacing(Rno) = UGSpacinglocal
            If UGAbove(Rno) = 0 Then UGAbove(Rno) = UGaboveLocal
            If UGBelow(Rno) = 0 Then UGBelow(Rno) = UGbelowLocal
            If UGSides(Rno) = 0 Then UGSides(Rno) = cSides
            If UGEnds(Rno) = 0 Then UGEnds(Rno) = cEnds

        ElseIf GoMetric = GoImperial Then
            ' Rise, span, spacing, cover and side/end widths scale by SIIntensity and are rounded
            ' by CInt, which rounds halves to even. For example, a product of 317.5 becomes 318
            ' and one of 316.5 becomes 316.
            UGRise(Rno) = CInt(UGRiseLocal * SIIntensity)
            UGSpan(Rno) = CInt(UGSpanLocal * SIIntensity)
            ' Length and end-cap length use SIFeetFactor, and chamber and end-cap storage use
            ' SIQFactor. Neither is rounded, unlike the SIIntensity group above.
            UGLength(Rno) = UGLengthLocal * SIFeetFactor
            UGChStor(Rno) = UGStorLocal * SIQFactor
            If UGSpacing(Rno) = 0 Then UGSpacing(Rno) = CInt(UGSpacinglocal * SIIntensity)
            If UGAbove(Rno) = 0 Then UGAbove(Rno) = CInt(UGaboveLocal * SIIntensity)
            If UGBelow(Rno) = 0 Then UGBelow(Rno) = CInt(UGbelowLocal * SIIntensity)
            If UGSides(Rno) = 0 Then UGSides(Rno) = CInt(cSides * SIIntensity)
            If UGEnds(Rno) = 0 Then UGEnds(Rno) = CInt(cEnds * SIIntensity)

            ' Converts the class fields in place. Each case assigns them before this point, so
            ' repeated calls do not compound. An index matching no case skips that assignment, and
            ' the stored values are multiplied again.
            EndCapStor *= SIQFactor
            EndCapLen *= SIFeetFactor
        End If
    End Sub
#End Region


    ' Moved from D1Hyd.xaml.vb, which stays out of the build with its poorer copies.
    ''' <summary>
    ''' End-cap storage and length are set by GetChamberSpecs. After a metric call they hold the
    ''' converted values, not the catalog ones.
    ''' </summary>
    Dim EndCapStor As Single
    Dim EndCapLen As Single


    ' Moved from PopulateBasinWindow.xaml.vb, which stays out of the build with its poorer copies.
#Region "Populate Underground Storage Tables"

    ''' <summary>
    ''' Rebuilds the incremental and total volumes from the typed-in rows for contours (index 0) or
    ''' manual entry (index 3), then stacks all storage types into one curve and refreshes the grid
    ''' and plot.
    ''' </summary>
    Private Sub DoneBut_Click(sender As Object, e As RoutedEventArgs) Handles DoneBut.Click

        Dim lastrow As Integer
        Dim VolSum As Single
        Dim VolumeMet As String

        Select Case StorageIndex
            Case 0
                ' While scaling, the scaled areas replace the current contour areas before volumes
                ' are recomputed.
                If ImScaling = True Then
                    For X = 0 To Grows
                        Cnt(StorageIndex, X, Rno) = NewContour(X)
                    Next
                End If
                For X = 1 To Grows
                    ' A row with no positive stage or no positive area is blanked rather than
                    ' used, so it adds no volume.
                    If Stg(StorageIndex, X, Rno) > 0! And Cnt(StorageIndex, X, Rno) > 0! Then
                        VolSum = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                        VolumeMet = CVolumeBy(Rno)
                        Select Case VolumeMet
                            ' Conic method: (A1 + A2 + sqrt(A1*A2)) * h / 3. Example: areas 100
                            ' and 400 over 2 ft give (100 + 400 + 200) * 2 / 3 = about 467.
                            Case "Conic"
                                Ins(StorageIndex, X, Rno) = (Cnt(StorageIndex, X - 1, Rno) * Cnt(StorageIndex, X, Rno)) ^ 0.5
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) + Cnt(StorageIndex, X - 1, Rno) + Cnt(StorageIndex, X, Rno)
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * 0.3333 * VolSum
                            ' Average end area. Example: areas 100 and 400 over 2 ft give 250 * 2
                            ' = 500.
                            Case Else
                                Ins(StorageIndex, X, Rno) = (Cnt(StorageIndex, X - 1, Rno) + Cnt(StorageIndex, X, Rno)) * 0.5
                                Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * VolSum
                        End Select
                        ' Voids are entered in percent, so 40 keeps 40% of the geometric volume.
                        Ins(StorageIndex, X, Rno) = Ins(StorageIndex, X, Rno) * CVoids(Rno) * 0.01

                        Ts(StorageIndex, X, Rno) = Ts(StorageIndex, X - 1, Rno) + Ins(StorageIndex, X, Rno)
                        lastrow = X
                    Else
                        Stg(StorageIndex, X, Rno) = 0!
                        Elev(StorageIndex, X, Rno) = 0!
                        Cnt(StorageIndex, X, Rno) = 0!
                        Ins(StorageIndex, X, Rno) = 0!
                        Ts(StorageIndex, X, Rno) = 0!
                    End If
                Next
                For X = 0 To Grows
                    If Elev(StorageIndex, X, Rno) > 0 And Cnt(StorageIndex, X, Rno) <= 0! Then
                        MessageBox.Show("Contour Areas should be > zero." & vbCr &
                                      "Pond Profile plots may not render properly.",
                                      "Data Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit For
                    End If
                Next
            Case 3
                ' While scaling, the scaled total storages replace the typed-in totals before the
                ' increments are recomputed.
                If ImScaling = True Then
                    For X = 0 To Grows
                        Ts(StorageIndex, X, Rno) = NewTotStor(X)
                    Next
                End If
                Ins(StorageIndex, 0, Rno) = 0
                Ts(StorageIndex, 0, Rno) = 0
                For X = 1 To Grows
                    If Val(Stg(StorageIndex, X, Rno)) > 0 And Val(Ts(StorageIndex, X, Rno)) > 0 Then
                        VolSum = Stg(StorageIndex, X, Rno) - Stg(StorageIndex, X - 1, Rno)
                        ' For manual entry the totals are the input, and each increment is the
                        ' difference from the row below.
                        Ins(StorageIndex, X, Rno) = Ts(StorageIndex, X, Rno) - Ts(StorageIndex, X - 1, Rno)
                        lastrow = X
                    Else
                        Stg(StorageIndex, X, Rno) = 0!
                        Elev(StorageIndex, X, Rno) = 0!
                        Cnt(StorageIndex, X, Rno) = 0!
                        Ins(StorageIndex, X, Rno) = 0!
                        Ts(StorageIndex, X, Rno) = 0!
                    End If
                Next
        End Select
        ' Everything from the first row with zero stage, elevation or total storage is cleared, so
        ' the table always ends at its first gap.
        For X = 1 To Grows
            If Stg(StorageIndex, X, Rno) = 0! Or Elev(StorageIndex, X, Rno) = 0 Or Ts(StorageIndex, X, Rno) = 0! Then
                For Y = X To Grows
                    Stg(StorageIndex, Y, Rno) = 0!
                    Elev(StorageIndex, Y, Rno) = 0!
                    Cnt(StorageIndex, Y, Rno) = 0!
                    Ins(StorageIndex, Y, Rno) = 0!
                    Ts(StorageIndex, Y, Rno) = 0!
                Next
                Exit For
            End If
        Next

        ComputeIntermediate()
        FillPondTable()
        PlotStageStorage()

        ' Rows are counted from 0, so a last valid row of 2 means three rows.
        If lastrow < 2 Then
            MessageBox.Show("At least three (3) rows of data are required for accurate results", "Data Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            SetupPondInput()
            PondContoursGrid.ShowMarquee = False
            PondContoursGrid.Select(1, 0, True)
            NextStep3But.IsEnabled = True
        End If

        ' Each scale step is 1% of the current area or total storage, stored as a whole number.
        ' Example: an area of 12,345 gives a step of 123.
        For X = 0 To Grows
            If StorageIndex = 0 Then
                PondScaleIncr(X) = Cnt(StorageIndex, X, Rno) * 0.01
            ElseIf StorageIndex = 3 Then
                PondScaleIncr(X) = Ts(StorageIndex, X, Rno) * 0.01
            End If
        Next
        ImScaling = False
        ButScalePondUp.Visibility = Visibility.Visible
        ButScalePondDn.Visibility = Visibility.Visible
    End Sub


#End Region

#Region "Post-Processing Subs"


#End Region


    ' Moved from MainWindow.4.2.xaml.vb, which stays out of the build with its poorer copies.
    ''' <summary>
    ''' Unlike the horizontal version, the right handle is always drawn. The left one needs HxL &gt;
    ''' 0.
    ''' </summary>
    Private Sub AddVResizeHandle(ByVal HxL As Single, ByVal HxR As Single, ByVal Hy As Single)
        ' Plot the right side resizing handle, and the left one when given
        Dim Mult As Integer = -1
        ' These items only satisfactory to edit by dragging handle left or right
        If ResizeStructure = "Riser" Or ResizeStructure = "Culvert" Or _
            ResizeStructure = "Orifice" Then Mult = 1
        Dim VhandleRt As New Path()
        VhandleRt.Name = "VhandleRt"
        VhandleRt.Stroke = Brushes.Red
        VhandleRt.StrokeThickness = 1
        VhandleRt.Opacity = 0.75
        VhandleRt.IsHitTestVisible = False
        sData = ""
        ' Draw vertical bar
        sData = " M " & XCanvas(HxR) & "," & YCanvas(Hy) - 0.01 * Mult * SchematicDiagram.Width
        sData &= " L " & XCanvas(HxR) & "," & YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width
        VhandleRt.Data = Geometry.Parse(sData)
        SchematicDiagram.Children.Add(VhandleRt)
        Canvas.SetZIndex(VhandleRt, 99)

        ' Draw handle end circle Right
        Dim CVhandle As New Ellipse
        CVhandle.Name = "CVhandleRt"
        CVhandle.Fill = Brushes.Red
        CVhandle.Stroke = Brushes.Red
        CVhandle.StrokeThickness = 1
        CVhandle.IsHitTestVisible = False
        Y1 = YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width
        X1 = XCanvas(HxR)
        CVhandle.Height = 0.015 * SchematicDiagram.Width
        CVhandle.Width = 0.015 * SchematicDiagram.Width
        Canvas.SetLeft(CVhandle, X1 - CVhandle.Width * 0.5)
        Canvas.SetTop(CVhandle, Y1 - CVhandle.Height * 0.5)
        Canvas.SetZIndex(CVhandle, 99)
        SchematicDiagram.Children.Add(CVhandle)

        If HxL > 0 Then
            Dim VhandleLt As New Path()
            VhandleLt = New Path()
            VhandleLt.Name = "VhandleLt"
            VhandleLt.Stroke = Brushes.Red
            VhandleLt.StrokeThickness = 1
            VhandleLt.Opacity = 0.75
            VhandleLt.IsHitTestVisible = False
            sData = ""
            ' Draw vertical bar
            sData = " M " & XCanvas(HxL) & "," & YCanvas(Hy) - 0.01 * Mult * SchematicDiagram.Width
            sData &= " L " & XCanvas(HxL) & "," & YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width
            VhandleLt.Data = Geometry.Parse(sData)
            SchematicDiagram.Children.Add(VhandleLt)
            Canvas.SetZIndex(VhandleLt, 99)

            ' Draw handle end circle Left
            CVhandle = New Ellipse
            CVhandle.Name = "CVhandleLt"
            CVhandle.Fill = Brushes.Red
            CVhandle.Stroke = Brushes.Red
            CVhandle.StrokeThickness = 1
            CVhandle.IsHitTestVisible = False
            Y1 = YCanvas(Hy) - 0.05 * Mult * SchematicDiagram.Width
            X1 = XCanvas(HxL)
            CVhandle.Height = 0.015 * SchematicDiagram.Width
            CVhandle.Width = 0.015 * SchematicDiagram.Width
            Canvas.SetLeft(CVhandle, X1 - CVhandle.Width * 0.5)
            Canvas.SetTop(CVhandle, Y1 - CVhandle.Height * 0.5)
            Canvas.SetZIndex(CVhandle, 99)
            SchematicDiagram.Children.Add(CVhandle)
        End If

    End Sub
    Public Function YCanvasUGL(ByVal Y As Single) As Single
        YCanvasUGL = CanvasUGL.Height - (Y - yMinC) * _
            CanvasUGL.Height / (yMaxC - yMinC)
    End Function
    Public Function XWorldUGL(ByVal X As Single) As Single
        XWorldUGL = X * (xMaxC - xMinC) / CanvasUGL.Width + xMinC
    End Function
    Public Function YWorldUGL(ByVal Y As Single) As Single
        YWorldUGL = yMinC - (Y - CanvasUGL.Height) * _
            (yMaxC - yMinC) / CanvasUGL.Height
    End Function
    Public Function XWorld(ByVal X As Single) As Single
        XWorld = X * (xMax - xMin) / SchematicDiagram.Width + xMin
    End Function
    Public Function YWorld(ByVal Y As Single) As Single
        YWorld = yMin - (Y - SchematicDiagram.Height) * _
            (yMax - yMin) / SchematicDiagram.Height
    End Function

    ''' <summary>
    ''' This shares the schematic's world extents but scales to CanvasPlPr's own size.
    ''' </summary>
    Public Function XCanvasPlPr(ByVal X As Single) As Single
        XCanvasPlPr = (X - xMin) * CanvasPlPr.Width / _
            (xMax - xMin)
    End Function
    Public Function YCanvasPlPr(ByVal Y As Single) As Single
        YCanvasPlPr = CanvasPlPr.Height - (Y - yMin) * _
            CanvasPlPr.Height / (yMax - yMin)
    End Function
    Public Function XWorldPlPr(ByVal X As Single) As Single
        XWorldPlPr = X * (xMax - xMin) / CanvasPlPr.Width + xMin
    End Function
    Public Function YWorldPlPr(ByVal Y As Single) As Single
        YWorldPlPr = yMin - (Y - CanvasPlPr.Height) * _
            (yMax - yMin) / CanvasPlPr.Height
    End Function
    Public Function XCanvasSch(ByVal X As Single) As Single
        XCanvasSch = (X - xMin) * CanvasSch.Width / _
            (xMax - xMin)
    End Function
    Public Function YCanvasSch(ByVal Y As Single) As Single
        YCanvasSch = CanvasSch.Height - (Y - yMin) * _
            CanvasSch.Height / (yMax - yMin)
    End Function
    Public Function XWorldSch(ByVal X As Single) As Single
        XWorldSch = X * (xMax - xMin) / CanvasSch.Width + xMin
    End Function
    Public Function YWorldSch(ByVal Y As Single) As Single
        YWorldSch = yMin - (Y - CanvasSch.Height) * _
            (yMax - yMin) / CanvasSch.Height
    End Function

End Class
