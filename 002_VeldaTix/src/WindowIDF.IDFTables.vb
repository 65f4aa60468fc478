' Fills the IDF window's three result grids and derives a full set of return-period depths from
' two entered ones. Each setup method sizes one FlexGrid and labels its columns by return period,
' taking the last three from IDFIndex6 to IDFIndex8. It labels the rows by duration or
' coefficient, then writes one column per return-period index 1 to Idf from the shared arrays
' Intensity, Cf and CoeffB/D/E/F, with grid column X-1 holding array index X. ComputeIDFHydro35
' reads the index-2 and index-8 depths from Hydro35Table, checks them, interpolates indices 4 to
' 7, converts depths to hourly rates and hands off to ComputeBDECoeffs. The setup methods only
' show what those arrays hold when they are called.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports C1.WPF.FlexGrid
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class WindowIDF
    Inherits Window

    ''' <summary>
    ''' Builds the 25-row intensity grid: row 0 holds the correction factor Cf, and rows 1 to 24
    ''' hold intensities for 5 to 120 minutes in 5-minute steps, one column per return period.
    ''' </summary>
    Public Sub SetupIDFTable()
        Dim j As Integer
        Dim Intense As Single

        'Set column and row header sizes
        With IDFTable.RowHeaders
            .Columns.Item(0).Width = New GridLength(123)
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Right
        End With

        ' Widths are set only for the first Idf columns, the same count later filled with data.
        For X = 1 To Idf
            IDFTable.Columns.Item(X - 1).Width = New GridLength(70)
            IDFTable.Columns(X - 1).HorizontalAlignment = Windows.HorizontalAlignment.Center
        Next

        With IDFTable
            .ColumnHeaders.Rows.Item(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .ColumnHeaders.Item(0, 0) = "1-yr"
            .ColumnHeaders.Item(0, 1) = "2-yr"
            .ColumnHeaders.Item(0, 2) = "3-yr"
            .ColumnHeaders.Item(0, 3) = "5-yr"
            .ColumnHeaders.Item(0, 4) = "10-yr"
            .ColumnHeaders.Item(0, 5) = IDFIndex6.ToString & "-yr"
            .ColumnHeaders.Item(0, 6) = IDFIndex7.ToString & "-yr"
            .ColumnHeaders.Item(0, 7) = IDFIndex8.ToString & "-yr"

            .RowHeaders.Item(0, 0) = "Correction Factor, Cf"
            ' Row header X is labelled X*5 minutes, so row 1 reads "5-min" and row 24 reads
            ' "120-min", matching the duration loop below.
            For X = 1 To 24
                .RowHeaders.Item(X, 0) = (X * 5).ToString & "-min"
            Next
        End With

        For X = 0 To 24
            IDFTable.Rows.Item(X).Height = "26"
        Next

        'Fill columns with data
        For X = 1 To Idf
            IDFTable(0, X - 1) = Format(Cf(X), "0.00")
            ' j is the grid row and Y the duration in minutes, and they advance together: Y=5
            ' lands in row 1 and Y=120 in row 24, after which Y=125 ends the loop with 24 rows
            ' filled.
            j = 0
            Y = 5
            Do
                j = j + 1
                Intense = Intensity(X, Y)
                ' GetFormat picks the number format for each value, unlike the Cf row, which
                ' always shows two decimals.
                IDFTable(j, X - 1) = Format(Intense, GetFormat(Intense))
                Y = Y + 5
            Loop Until Y > 120
        Next

        'Setup labels
        Select Case IdfType
            Case "FHA"
                TableLabel.Content = "I = B/(Tc + D) ^ E"
            Case "Poly"
                TableLabel.Content = "I = A + BX + CX^2 + DX^3"
        End Select

        SmallTableLabel.Content = "Note: Rainfall intensities in " & UnitIn & "/hr."

    End Sub
    ''' <summary>
    ''' Shows intensities for the four durations 5, 15, 30 and 60 minutes, and makes the grid
    ''' editable only when existing points are the chosen source.
    ''' </summary>
    Public Sub SetupExistingTable()
        'Setup Column and row headers size

        With ExistingIDFTable.RowHeaders
            .Columns.Item(0).Width = New GridLength(96)
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Right
        End With

        For X = 1 To Idf
            ExistingIDFTable.Columns.Item(X - 1).Width = New GridLength(70)
            ExistingIDFTable.Columns.Item(X - 1).HorizontalAlignment = Windows.HorizontalAlignment.Center
        Next

        With ExistingIDFTable
            .ColumnHeaders.Rows.Item(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .ColumnHeaders.Item(0, 0) = "1-yr"
            .ColumnHeaders.Item(0, 1) = "2-yr"
            .ColumnHeaders.Item(0, 2) = "3-yr"
            .ColumnHeaders.Item(0, 3) = "5-yr"
            .ColumnHeaders.Item(0, 4) = "10-yr"
            .ColumnHeaders.Item(0, 5) = IDFIndex6.ToString & "-yr"
            .ColumnHeaders.Item(0, 6) = IDFIndex7.ToString & "-yr"
            .ColumnHeaders.Item(0, 7) = IDFIndex8.ToString & "-yr"
            .RowHeaders.Item(0, 0) = "5-min"
            .RowHeaders.Item(1, 0) = "15-min"
            .RowHeaders.Item(2, 0) = "30-min"
            .RowHeaders.Item(3, 0) = "60-min"
        End With

        For X = 0 To 3
            ExistingIDFTable.Rows.Item(X).Height = "26"
        Next

        'Enter values in table

        For X = 1 To Idf
            ' Each cell reads Intensity twice, once for the value and once to choose its format.
            ExistingIDFTable(0, X - 1) = Format(Intensity(X, 5), GetFormat(Intensity(X, 5)))
            ExistingIDFTable(1, X - 1) = Format(Intensity(X, 15), GetFormat(Intensity(X, 15)))
            ExistingIDFTable(2, X - 1) = Format(Intensity(X, 30), GetFormat(Intensity(X, 30)))
            ExistingIDFTable(3, X - 1) = Format(Intensity(X, 60), GetFormat(Intensity(X, 60)))
        Next

        ' In entry mode the grid becomes editable, with the marquee and the clear button on;
        ' otherwise it is read-only and only the label text depends on the source option.
        If OptionExistingPts.IsChecked = True Then
            ExistingLabel.Content = "Enter Intensities from Existing IDF Curves or NOAA Atlas 14"
            ExistingIDFLabel.Content = "Note: Enter rainfall intensities in " & UnitIn & "/hr."
            ExistingIDFTable.IsReadOnly = False
            Btn4Clear.IsEnabled = True
            ExistingIDFTable.ShowMarquee = True
        Else
            ExistingIDFTable.IsReadOnly = True
            Btn4Clear.IsEnabled = False
            ExistingIDFTable.ShowMarquee = False
            ExistingIDFLabel.Content = "Note: Rainfall intensities in " & UnitIn & "/hr."
            If OptionHydro35.IsChecked = True Then
                ExistingLabel.Content = "Computed Intermediate Intensity Values"
            ElseIf OptionNOAA.IsChecked = True Then
                ExistingLabel.Content = "Computed Intermediate Intensity Values"
            End If
        End If
        ' Apply starts disabled in either mode.
        Btn4Apply.IsEnabled = False

    End Sub
    ''' <summary>
    ''' Shows the equation coefficients for each return period, with row headers that switch between
    ''' the polynomial layout and the B/(Tc+D)^E layout.
    ''' </summary>
    Public Sub SetupCoeffTable()
        'Setup Column and row headers size
        With CoeffTable.RowHeaders
            .Columns.Item(0).Width = New GridLength(80)
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Right
        End With

        For X = 1 To Idf
            CoeffTable.Columns.Item(X - 1).Width = New GridLength(72)
            CoeffTable.Columns(X - 1).HorizontalAlignment = Windows.HorizontalAlignment.Center
        Next

        With CoeffTable
            .ColumnHeaders.Rows.Item(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .ColumnHeaders.Item(0, 0) = "1-yr"
            .ColumnHeaders.Item(0, 1) = "2-yr"
            .ColumnHeaders.Item(0, 2) = "3-yr"
            .ColumnHeaders.Item(0, 3) = "5-yr"
            .ColumnHeaders.Item(0, 4) = "10-yr"
            .ColumnHeaders.Item(0, 5) = IDFIndex6.ToString & "-yr"
            .ColumnHeaders.Item(0, 6) = IDFIndex7.ToString & "-yr"
            .ColumnHeaders.Item(0, 7) = IDFIndex8.ToString & "-yr"

            ' The polynomial layout needs both options checked; any other combination uses the B,
            ' D, E labels with a blank fifth row header.
            If OptionCoeff.IsChecked = True And OptionCoeffPoly.IsChecked = True Then
                .RowHeaders.Item(0, 0) = "Cf"
                .RowHeaders.Item(1, 0) = "A"
                .RowHeaders.Item(2, 0) = "B"
                .RowHeaders.Item(3, 0) = "C"
                .RowHeaders.Item(4, 0) = "D"
            Else
                .RowHeaders.Item(0, 0) = "Cf"
                .RowHeaders.Item(1, 0) = "B"
                .RowHeaders.Item(2, 0) = "D"
                .RowHeaders.Item(3, 0) = "E"
                .RowHeaders.Item(4, 0) = ""
            End If
        End With

        For X = 0 To 4
            CoeffTable.Rows.Item(X).Height = "26"
        Next

        'Enter values in table

        For X = 1 To Idf
            CoeffTable(0, X - 1) = Format(Cf(X), "0.00")
            ' The arrays go into fixed rows whatever the layout, so under the polynomial labels A,
            ' B, C and D show CoeffB, CoeffD, CoeffE and CoeffF.
            CoeffTable(1, X - 1) = Format(CoeffB(X), "0.0000")

            CoeffTable(2, X - 1) = Format(CoeffD(X), "0.0000")
            CoeffTable(3, X - 1) = Format(CoeffE(X), "0.0000")
            If OptionCoeff.IsChecked = True And OptionCoeffPoly.IsChecked = True Then
                CoeffTable(4, X - 1) = Format(CoeffF(X), "0.0000")
            Else
                ' In the three-coefficient layout the fifth row shows a dash.
                CoeffTable(4, X - 1) = "-"
            End If
        Next

        ' Known coefficients get an entry heading for the chosen equation; otherwise the heading
        ' names the computed B/(Tc+D)^E coefficients.
        If OptionCoeff.IsChecked = True Then
            If OptionCoeffBDE.IsChecked = True Then
                CoeffLabel.Content = "Enter Known Equation Coefficients, I = B/(Tc + D)^E"
            Else
                CoeffLabel.Content = "Enter Known Equation Coefficients, I = (A + BX + CX^2 + DX^3)"
            End If
        Else
            CoeffLabel.Content = "Computed IDF Equation Coefficients, I = B/(Tc + D)^E"
        End If
        ' After setup only Finish is enabled.
        BtnCoeffApply.IsEnabled = False
        BtnCoeffFinish.IsEnabled = True
        BtnCoeffNext.IsEnabled = False
    End Sub
    ''' <summary>
    ''' Derives depths at every return-period index from two entered ones: index 2 from row 0 and
    ''' index 8 from row 1 of Hydro35Table, each with 5, 15 and 60 minute columns. It then computes
    ''' the coefficients.
    ''' </summary>
    Sub ComputeIDFHydro35()

        ' Val returns 0 for text that does not start with a number, so empty or non-numeric cells
        ' fail the range check below.
        Min5(2) = Val(Hydro35Table(0, 0))
        Min15(2) = Val(Hydro35Table(0, 1))
        Min60(2) = Val(Hydro35Table(0, 2))
        Min5(8) = Val(Hydro35Table(1, 0))
        Min15(8) = Val(Hydro35Table(1, 1))
        Min60(8) = Val(Hydro35Table(1, 2))

        'Screen for error values
        For X = 2 To 8 Step 6
            ' Any zero or negative depth stops here with a message, before any array entry other
            ' than the six inputs is changed.
            If Min5(X) <= 0 Or Min15(X) <= 0 Or Min60(X) <= 0 Then
                Msg = "Precipitation value(s) out of realistic range."
                MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
                Exit Sub
            End If
        Next X

        For X = 2 To 8 Step 6
            ' Strictly falling values from 5 to 15 to 60 minutes, for example 1.5, 1.0 and 0.6,
            ' are treated as rates rather than depths and rejected without computing anything.
            If Min5(X) > Min15(X) And Min15(X) > Min60(X) Then
                Msg = "Data values appear to be intensity rather than total " & UnitIn & "."
                MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
                Exit Sub
            End If
        Next X

        'Compute 1-yr, 3-yr, and 100-yr values
        Min5(1) = 0
        ' Indices 1 and 3 are set to zero and skipped by the loops below, so they stay zero when
        ' ComputeBDECoeffs runs.
        Min15(1) = 0
        Min60(1) = 0
        Min5(3) = 0
        Min15(3) = 0
        Min60(3) = 0


        ' Min30 is cleared for indices 0 to Idf-1 and then filled only for indices 2 and 4 to 8.
        Array.Clear(Min30, 0, Idf)
        'Clear values for 1-yr, 3-yr, and 100-yr intermediate values
        Array.Clear(Min5, 4, 4)
        Array.Clear(Min15, 4, 4)
        Array.Clear(Min60, 4, 4)

        ' Each intermediate index is a weighted mix of the index-8 and index-2 depths. For
        ' example, with Min5(8)=2.0 and Min5(2)=1.0, Min5(4) = 0.278*2.0 + 0.674*1.0 = 1.23, and
        ' the same weights apply to all three durations.
        Min5(4) = 0.278 * Min5(8) + 0.674 * Min5(2)
        Min5(5) = 0.449 * Min5(8) + 0.496 * Min5(2)
        Min5(6) = 0.669 * Min5(8) + 0.293 * Min5(2)
        Min5(7) = 0.835 * Min5(8) + 0.146 * Min5(2)

        Min15(4) = 0.278 * Min15(8) + 0.674 * Min15(2)
        Min15(5) = 0.449 * Min15(8) + 0.496 * Min15(2)
        Min15(6) = 0.669 * Min15(8) + 0.293 * Min15(2)
        Min15(7) = 0.835 * Min15(8) + 0.146 * Min15(2)

        Min60(4) = 0.278 * Min60(8) + 0.674 * Min60(2)
        Min60(5) = 0.449 * Min60(8) + 0.496 * Min60(2)
        Min60(6) = 0.669 * Min60(8) + 0.293 * Min60(2)
        Min60(7) = 0.835 * Min60(8) + 0.146 * Min60(2)

        For X = 1 To Idf
            Select Case X
                Case 2, 4 To 8
                    ' The 30-minute depth is a 0.49/0.51 blend of the 60- and 15-minute depths:
                    ' with 2.0 and 1.2 it gives 0.98 + 0.612 = 1.592.
                    Min30(X) = 0.49 * Min60(X) + 0.51 * Min15(X)
            End Select
        Next X

        For X = 1 To Idf
            Select Case X
                Case 2, 4 To 8
                    ' Depths become hourly rates by scaling to 60 minutes: 5-minute values times
                    ' 12, 15-minute times 4 and 30-minute times 2, so 1.592 becomes 3.184. The
                    ' 60-minute depth already equals its rate.
                    Min5(X) = Min5(X) * 12
                    Min15(X) = Min15(X) * 4
                    Min30(X) = Min30(X) * 2
            End Select
        Next

        ' Coefficients are computed only when both input checks pass.
        ComputeBDECoeffs()

    End Sub
End Class
