Imports C1.WPF.FlexGrid

''' <summary>
''' Area-weighted runoff coefficient (MyOrigin "Rational") or curve number ("SCS") of hydrograph
''' HyNo from up to MaxComposite sub-areas. OK stores the sub-areas in CompDesc, CompA and CompC
''' and, when their areas add up to more than zero, leaves the total area in TotalA and the
''' weighted value in Comp, and writes both to DArea and RunoffCoefficients.
''' </summary>
Public Class CompositeDialog

    Private Sub CompositeDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Title = If(MyOrigin = "SCS", "Composite Curve Number, CN", "Composite Runoff Coefficient, C")
        For X = 1 To 3
            CompGrid.Columns.Add(New Column())
        Next
        CompGrid.Columns(0).Width = New GridLength(170)
        CompGrid.ColumnHeaders(0, 0) = "Surface Description"
        CompGrid.ColumnHeaders(0, 1) = "Area (" & UnitAcre & ")"
        CompGrid.ColumnHeaders(0, 2) = If(MyOrigin = "SCS", "CN", "C")
        ' One row a sub-area, then the read-only composite row.
        For R = 0 To MaxComposite
            CompGrid.Rows.Add(New Row())
        Next
        For R = 1 To MaxComposite
            CompGrid.RowHeaders(R - 1, 0) = Format(R, "0")
            CompGrid(R - 1, 0) = CompDesc(HyNo, R)
            If CompA(HyNo, R) > 0 Then CompGrid(R - 1, 1) = Format(CompA(HyNo, R), "0.000")
            If CompC(HyNo, R) > 0 Then CompGrid(R - 1, 2) = Format(CompC(HyNo, R), If(MyOrigin = "SCS", "0", "0.00"))
        Next
        CompGrid.Rows(MaxComposite).IsReadOnly = True
        CompGrid(MaxComposite, 0) = "Composite"
        ShowComposite()
    End Sub

    ''' <summary>Total area of the sub-areas in the grid; Weighted gets their area-weighted C or CN.</summary>
    Private Function ComputeComposite(ByRef Weighted As Single) As Single
        Dim Area As Single = 0, Sum As Single = 0
        For R = 0 To MaxComposite - 1
            Area += Val(CompGrid(R, 1))
            Sum += Val(CompGrid(R, 1)) * Val(CompGrid(R, 2))
        Next
        Weighted = 0
        If Area > 0 Then
            ' C is kept to two decimals, CN to a whole number.
            If MyOrigin = "SCS" Then Weighted = CSng(Math.Round(Sum / Area)) Else Weighted = CSng(Math.Round(Sum / Area, 2))
        End If
        Return Area
    End Function

    Private Sub ShowComposite()
        Dim W As Single
        Dim A As Single = ComputeComposite(W)
        CompGrid(MaxComposite, 1) = Format(A, "0.000")
        CompGrid(MaxComposite, 2) = Format(W, If(MyOrigin = "SCS", "0", "0.00"))
    End Sub

    Private Sub CompGrid_CellEditEnded(sender As Object, e As CellEditEventArgs) Handles CompGrid.CellEditEnded
        ShowComposite()
    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        Dim W As Single
        Dim A As Single = ComputeComposite(W)
        For R = 1 To MaxComposite
            CompDesc(HyNo, R) = CStr(CompGrid(R - 1, 0))
            CompA(HyNo, R) = Val(CompGrid(R - 1, 1))
            CompC(HyNo, R) = Val(CompGrid(R - 1, 2))
        Next
        ' With no sub-areas the area and coefficient typed in the hydrograph grid stay.
        If A > 0 Then
            TotalA = A : Comp = W
            DArea(HyNo) = TotalA
            RunoffCoefficients(HyNo) = Comp
            HyCurrentCalc(HyNo) = False
        End If
        INeedSaved = True
        DialogResult = True
    End Sub

    Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click
        ' Only the grid is blanked; the stored sub-areas change on OK.
        For R = 0 To MaxComposite - 1
            For C = 0 To 2
                CompGrid(R, C) = ""
            Next
        Next
        ShowComposite()
    End Sub

    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        Close()
    End Sub

End Class
