' Copies the stored data for the culvert numbered CulvNo from the per-culvert arrays into the
' input grid and its companion selectors. Along the way it corrects some stored values: Manning n
' is set from the material, a zero barrel count becomes 1, skew is clamped, QMax is raised to at
' least QMin, and the scour soil type is reduced to 0 or 1. Rows are shown, hidden, relabelled or
' locked according to the top type, discharge method, tailwater start and soil choices. Rows 15
' and 20 can receive a newly built "Define..." button. It ends by refreshing the culvert list and
' selecting entry CulvNo - 1, so culvert numbers are 1-based while list positions are 0-based.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Linq

Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended

Partial Public Class MainWindow
    Inherits Window


    Public Sub UpdateCulvInputGrid()

        ' The column header shows the culvert number as a plain integer, so culvert 3 appears as
        ' "3".
        CulvInputGrid.ColumnHeaders(0, 0) = Format(CulvNo, "#0")

        CulvInputGrid(0, 0) = CulvId(CulvNo)

        CulvShape.SelectedIndex = CuShape(CulvNo)
        CulvInlet.SelectedIndex = InlEdge(CulvNo)


        ' A zero n counts as unset here; only in that case is PipeWallThickness set to 1.1 before
        ' SetCulvWallThickness runs.
        If CulvertManningN(CulvNo) = 0 Then
            CulvertManningN(CulvNo) = My.Settings.nvConc
            PipeWallThickness = 1.1
        End If

        ' The material combo index is the stored material code, so codes 0 to 5 line up with the
        ' combo entries in order.
        CulvNv.SelectedIndex = CulvMat(CulvNo)

        'Adjust Pipe Wall Thickness 
        SetCulvWallThickness()

        ' Whatever n was stored, it is replaced by the settings value for the material code.
        Select Case CulvMat(CulvNo)
            Case Is = 0
                CulvertManningN(CulvNo) = My.Settings.nvConc
            Case Is = 1
                CulvertManningN(CulvNo) = My.Settings.nvCorSteel
            Case Is = 2
                CulvertManningN(CulvNo) = My.Settings.nvCorAlum
            Case Is = 3
                CulvertManningN(CulvNo) = My.Settings.nvPVC
            Case Is = 4
                CulvertManningN(CulvNo) = My.Settings.nvHDPE
            Case Is = 5
                CulvertManningN(CulvNo) = My.Settings.nvCorPoly
            Case Else
                ' Unknown material code - select and set material to Concrete
                CulvMat(CulvNo) = 0
                CulvNv.SelectedIndex = 0
                CulvertManningN(CulvNo) = My.Settings.nvConc
        End Select

        ' Rise is stored in feet and shown in whole inches; with a factor of 12, 1.5 is shown as
        ' 18. A zero or negative rise leaves the cell blank.
        If PRise(CulvNo) > 0.0 Then
            CulvInputGrid(5, 0) = Format(PRise(CulvNo) * InchesPerFt, "##0")
        Else
            CulvInputGrid(5, 0) = ""
        End If

        ' For shape 0, span is forced equal to rise and written back, so the span row mirrors the
        ' rise row.
        If CuShape(CulvNo) = 0 Then
            PSpan(CulvNo) = PRise(CulvNo)
        End If

        If PSpan(CulvNo) > 0.0 Then
            CulvInputGrid(6, 0) = Format(PSpan(CulvNo) * InchesPerFt, "##0")
        Else
            CulvInputGrid(6, 0) = ""
        End If

        ' Inverts test <> 0 rather than > 0, so negative elevations still display; only an exact
        ' zero is blanked.
        If InvD(CulvNo) <> 0.0 Then
            CulvInputGrid(7, 0) = Format(InvD(CulvNo), UnitFormat)
        Else
            CulvInputGrid(7, 0) = ""
        End If

        If CulvLength(CulvNo) > 0.0 Then
            ' FormatL picks the display format from the length value itself.
            CulvInputGrid(8, 0) = Format(CulvLength(CulvNo), FormatL(CulvLength(CulvNo)))
        Else
            CulvInputGrid(8, 0) = ""
        End If

        If InvU(CulvNo) <> 0.0 Then
            CulvInputGrid(9, 0) = Format(InvU(CulvNo), UnitFormat)
        Else
            CulvInputGrid(9, 0) = ""
        End If


        ' A zero barrel count is written back as 1, so later code always sees at least one barrel
        ' here.
        If BarrelCount(CulvNo) = 0 Then BarrelCount(CulvNo) = 1

        CulvInputGrid(10, 0) = Format(BarrelCount(CulvNo), "0")

        ' Skew is clamped into -MaxSkew..MaxSkew and stored. With a MaxSkew of 45, 60 becomes 45
        ' and -50 becomes -45. It is shown in whole degrees.
        If SkewAng(CulvNo) > MaxSkew Then SkewAng(CulvNo) = MaxSkew
        If SkewAng(CulvNo) < -MaxSkew Then SkewAng(CulvNo) = -MaxSkew

        CulvInputGrid(11, 0) = Format(SkewAng(CulvNo), "0")

        If TopWidth(CulvNo) > 0.0 Then
            CulvInputGrid(13, 0) = Format(TopWidth(CulvNo), UnitFormat)
        Else
            CulvInputGrid(13, 0) = ""
        End If

        ' Type 0 uses rows 16 and 17 for top elevation and crest length and hides row 15. Type 1
        ' swaps this around. Any other value changes neither the rows nor the top-type combo.
        Select Case TopType(CulvNo)
            Case Is = 0
                CulvInputGrid.Rows(15).Visible = False
                CulvInputGrid.Rows(16).Visible = True
                CulvInputGrid.Rows(17).Visible = True
                If TopElev(CulvNo) > 0.0 Then
                    CulvInputGrid(16, 0) = Format(TopElev(CulvNo), UnitFormat)
                Else
                    CulvInputGrid(16, 0) = ""
                End If

                If CrestLength(CulvNo) > 0.0 Then
                    CulvInputGrid(17, 0) = Format(CrestLength(CulvNo), UnitFormat)
                Else
                    CulvInputGrid(17, 0) = ""
                End If

                CulvTopType.SelectedIndex = 0

            Case Is = 1
                CulvInputGrid.Rows(15).Visible = True
                CulvInputGrid.Rows(16).Visible = False
                CulvInputGrid.Rows(17).Visible = False

                ' A new button is created on every call and placed in the cell; the row is locked
                ' so the cell cannot be typed into.
                CulvVariedTopBut = New Button
                CulvVariedTopBut.Margin = New Thickness(-2, 1.5, -2, 1.5)
                CulvVariedTopBut.Padding = New Thickness(5, 0, 0, 1)
                CulvVariedTopBut.IsTabStop = False
                CulvVariedTopBut.VerticalContentAlignment = VerticalAlignment.Top

                CulvVariedTopBut.Content = "Define..."
                CulvInputGrid(15, 0) = CulvVariedTopBut

                CulvInputGrid.Rows(15).IsReadOnly = True

                CulvTopType.SelectedIndex = 1

        End Select

        ' The branch follows the combo's index after it has been set from CuQMethod.
        DischargeMethodBox.SelectedIndex = CuQMethod(CulvNo)
        Select Case DischargeMethodBox.SelectedIndex
            Case Is = 0
                CulvInputGrid.Rows(21).Visible = True
                CulvInputGrid.Rows(22).Visible = True

                CulvInputGrid.Rows(20).IsReadOnly = False
                CulvInputGrid.Rows(21).IsReadOnly = False
                CulvInputGrid.Rows(22).IsReadOnly = False

                CulvInputGrid.RowHeaders(20, 0) = "Q min (" & UnitQ & ") "
                If QMin(CulvNo) > 0.0 Then
                    CulvInputGrid(20, 0) = Format(QMin(CulvNo), UnitFormat)
                Else
                    CulvInputGrid(20, 0) = ""
                End If

                CulvInputGrid.RowHeaders(21, 0) = "Q max (" & UnitQ & ") "
                ' QMax below QMin is raised to QMin in the stored array before display, so a blank
                ' QMin with a negative QMax leaves both rows blank.
                If QMax(CulvNo) < QMin(CulvNo) Then QMax(CulvNo) = QMin(CulvNo)

                If QMax(CulvNo) > 0.0 Then
                    CulvInputGrid(21, 0) = Format(QMax(CulvNo), UnitFormat)
                Else
                    CulvInputGrid(21, 0) = ""
                End If

                CulvInputGrid.RowHeaders(22, 0) = "Q increment (" & UnitQ & ") "
                If QIncr(CulvNo) > 0.0 Then
                    CulvInputGrid(22, 0) = Format(QIncr(CulvNo), UnitFormat)
                Else
                    CulvInputGrid(22, 0) = ""
                End If

            ' Rows 20 to 22 are taken over by a discharge-table button. Rows 21 and 22 are cleared
            ' and hidden, and all three are locked against editing.
            Case Is = 1
                CulvInputGrid.RowHeaders(20, 0) = "Discharge Table "

                CulvUserDefQ = New Button
                CulvUserDefQ.Margin = New Thickness(-2, 1.5, -2, 1.5)
                CulvUserDefQ.Padding = New Thickness(5, 0, 0, 1)
                CulvUserDefQ.IsTabStop = False
                CulvUserDefQ.VerticalContentAlignment = VerticalAlignment.Top

                CulvUserDefQ.Content = "Define..."
                CulvInputGrid(20, 0) = CulvUserDefQ

                CulvInputGrid.Rows(21).Visible = False
                CulvInputGrid.Rows(22).Visible = False
                CulvInputGrid(21, 0) = ""
                CulvInputGrid(22, 0) = ""
                CulvInputGrid.Rows(20).IsReadOnly = True
                CulvInputGrid.Rows(21).IsReadOnly = True
                CulvInputGrid.Rows(22).IsReadOnly = True


            ' Method 2 reuses the same three rows, relabelled for drainage area, runoff
            ' coefficient (two decimals) and Tc in minutes (one decimal).
            Case Is = 2
                CulvInputGrid.Rows(21).Visible = True
                CulvInputGrid.Rows(22).Visible = True
                CulvInputGrid.Rows(20).IsReadOnly = False
                CulvInputGrid.Rows(21).IsReadOnly = False
                CulvInputGrid.Rows(22).IsReadOnly = False

                CulvInputGrid.RowHeaders(20, 0) = "Drainage Area" & " (" & UnitAcre & ") "
                If DAreaCu(CulvNo) > 0.0 Then
                    CulvInputGrid(20, 0) = Format(DAreaCu(CulvNo), UnitFormat)
                Else
                    CulvInputGrid(20, 0) = ""
                End If

                CulvInputGrid.RowHeaders(21, 0) = "Runoff Coeff (C) "
                If CulvertRunoffCoefficient(CulvNo) > 0.0 Then
                    CulvInputGrid(21, 0) = Format(CulvertRunoffCoefficient(CulvNo), "0.00")
                Else
                    CulvInputGrid(21, 0) = ""
                End If

                CulvInputGrid.RowHeaders(22, 0) = "Tc (min) "
                If CulvertTimeOfConcentration(CulvNo) > 0.0 Then
                    CulvInputGrid(22, 0) = Format(CulvertTimeOfConcentration(CulvNo), "0.0")
                Else
                    CulvInputGrid(22, 0) = ""
                End If
        End Select

        ' An empty start condition takes the combo's current item. Assigning it back keeps the
        ' combo and the array in step.
        If StartHG(CulvNo) = "" Then StartHG(CulvNo) = CStr(CulvTw.SelectedItem)
        CulvTw.SelectedItem = StartHG(CulvNo)

        ' This is an exact text match; only "Known Elevation" exposes row 25.
        If StartHG(CulvNo) = "Known Elevation" Then
            CulvInputGrid.Rows(25).Visible = True
            CulvInputGrid.Rows(25).IsReadOnly = False
            If KnownElev(CulvNo) > 0 Then
                CulvInputGrid(25, 0) = Format(KnownElev(CulvNo), UnitFormat)
            Else
                CulvInputGrid(25, 0) = ""
            End If
        Else
            CulvInputGrid.Rows(25).Visible = False
            CulvInputGrid.Rows(25).IsReadOnly = True
        End If

        ' Scour drop height is shown even when zero, unlike most rows above.
        CulvInputGrid(27, 0) = Format(ScourDropHt(CulvNo), UnitFormat)
        CulvScour.SelectedIndex = ScourSoilType(CulvNo)

        ' Any index other than 0 is stored as soil type 1, which uses shear strength in row 29 and
        ' plasticity index in row 30. Type 0 shows the standard-deviation ratio in row 29 and
        ' hides row 30.
        If CulvScour.SelectedIndex = 0 Then   '"Sand/Gravel"
            ScourSoilType(CulvNo) = 0
            CulvInputGrid.RowHeaders(29, 0) = "Soil (D84/D16)^0.5"
            CulvInputGrid.Rows(30).Visible = False
            CulvInputGrid(29, 0) = Format(ScourStdDev(CulvNo), UnitFormat)
        Else
            ScourSoilType(CulvNo) = 1
            CulvInputGrid.RowHeaders(29, 0) = "Shear Strength " & "(" & UnitPressure & ")"
            CulvInputGrid(29, 0) = Format(ScourShear(CulvNo), UnitFormat)

            CulvInputGrid.Rows(30).Visible = True
            CulvInputGrid.RowHeaders(30, 0) = "Plasticity Index, PI "
            CulvInputGrid(30, 0) = Format(ScourPI(CulvNo), UnitFormat)

        End If


        ' Moves the grid selection back to the first cell after the rebuild.
        CulvInputGrid.Select(0, 0, False)
        ' The list is refreshed before its selection is set, so the selected index refers to the
        ' updated entries.
        UpdateCulvList()

        CulvertList.SelectedIndex = CulvNo - 1
    End Sub
End Class
