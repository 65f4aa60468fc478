Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits System.Windows.Window



    ''' <summary>
    ''' Picks the horizontal step from xMax - xMin using the imperial or metric table, and stores it
    ''' in ScaleX.
    ''' </summary>
    Public Function GetScx() As Single
        ' Range is xMax minus xMin in both tables, which are checked in ascending order; the first
        ' matching branch wins, so a value that sits exactly on a shared limit takes the smaller
        ' step.
        Dim Range As Double


        If GoMetric = False Then
            ' Example: xMin 2 and xMax 17 give a Range of 15, which matches the 4.5 to 15 branch
            ' before the 15 to 30 branch, so ScaleX becomes 1.
            Range = xMax - xMin
            ' A zero or negative range also lands here.
            If Range <= 0.5 Then
                ScaleX = 0.1
            ElseIf Range >= 0.5 And Range <= 1 Then
                ScaleX = 0.25
            ElseIf Range >= 1 And Range <= 4.5 Then
                ScaleX = 0.5
            ElseIf Range >= 4.5 And Range <= 15 Then
                ScaleX = 1
            ElseIf Range >= 15 And Range <= 30 Then
                ScaleX = 2
            ElseIf Range >= 30 And Range <= 75 Then
                ScaleX = 5
            ElseIf Range >= 75 And Range <= 150 Then
                ScaleX = 10
            ElseIf Range >= 150 And Range <= 200 Then
                ScaleX = 20
            ElseIf Range >= 200 And Range <= 400 Then
                ScaleX = 25
            ElseIf Range >= 400 And Range <= 600 Then
                ScaleX = 50
            ElseIf Range >= 600 And Range <= 1000 Then
                ScaleX = 100
            ElseIf Range > 1000 Then
                ' Above 1000 the step stays at 200, however large the range.
                ScaleX = 200
            Else
                ' Reached only when Range is NaN, since every comparison with NaN is False.
                ScaleX = 0.5
            End If

        ElseIf GoMetric = True Then
            Range = xMax - xMin
            ' The metric table uses finer limits at the low end, and a zero or negative range also
            ' gets 0.05 here.
            If Range <= 0.25 Then
                ScaleX = 0.05
            ElseIf Range >= 0.25 And Range <= 1.5 Then
                ScaleX = 0.1
            ElseIf Range >= 1.5 And Range <= 4.5 Then
                ScaleX = 0.25
            ElseIf Range >= 4.5 And Range <= 10 Then
                ScaleX = 0.5
            ElseIf Range >= 10 And Range <= 20 Then
                ScaleX = 1
            ElseIf Range >= 20 And Range <= 25 Then
                ' Example: a Range of exactly 25 meets the 20 to 25 branch first, so ScaleX is 2,
                ' not 5.
                ScaleX = 2
            ElseIf Range >= 25 And Range <= 50 Then
                ScaleX = 5
            ElseIf Range >= 50 And Range <= 100 Then
                ScaleX = 10
            ElseIf Range >= 100 And Range <= 200 Then
                ScaleX = 20
            ElseIf Range >= 200 And Range <= 500 Then
                ScaleX = 25
            ElseIf Range > 500 Then
                ' Above 500 the step stays at 50.
                ScaleX = 50
            Else
                ' As in the imperial table, only a NaN Range gets here.
                ScaleX = 0.5
            End If


        End If


        ' Callers always get 0.5, so the chosen step is only available through ScaleX.
        Return 0.5

    End Function


End Class
