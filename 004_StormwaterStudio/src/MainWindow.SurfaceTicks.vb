' Picks the chart's x-axis tick spacing from the width of the plotted x-range and stores it in the
' shared TickInterval field. The imperial branch measures the range from xMax3 and xMin3, and the
' metric branch from xMax and xMin, so those bounds must be set before the call.
Imports C1.WPF.C1Chart
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits System.Windows.Window


    Public Function GetScx() As Single
        ' Nothing below changes xticknum, so every call returns 0.5 and the useful result is the
        ' TickInterval value.
        Dim xticknum As Single = 0.5
        If GoMetric = False Then
            ' A zero or negative span matches the first test and gives TickInterval 0.
            Dim DoubleDiff As Double = xMax3 - xMin3
            If DoubleDiff <= 0.5 Then
                TickInterval = 0
            ElseIf DoubleDiff >= 0.5 And DoubleDiff <= 1.0 Then
                TickInterval = 0
            ElseIf DoubleDiff >= 1.0 And DoubleDiff <= 4.5 Then
                TickInterval = 0
            ElseIf DoubleDiff >= 4.5 And DoubleDiff <= 15.0 Then
                TickInterval = 1
            ElseIf DoubleDiff >= 15.0 And DoubleDiff <= 30.0 Then
                TickInterval = 2
            ElseIf DoubleDiff >= 30.0 And DoubleDiff <= 75.0 Then
                TickInterval = 5
            ElseIf DoubleDiff >= 75.0 And DoubleDiff <= 150.0 Then
                TickInterval = 10
            ElseIf DoubleDiff >= 150.0 And DoubleDiff <= 200.0 Then
                TickInterval = 20
            ElseIf DoubleDiff >= 200 And DoubleDiff <= 400.0 Then
                TickInterval = 25
            ElseIf DoubleDiff >= 400.0 And DoubleDiff <= 600.0 Then
                TickInterval = 50
            ElseIf DoubleDiff >= 600.0 And DoubleDiff <= 1000.0 Then
                TickInterval = 100
            ElseIf DoubleDiff > 1000.0 Then
                TickInterval = 200
            Else
                TickInterval = 0
            End If
        Else
            If GoMetric = True Then
                ' The metric steps are smaller than the imperial ones: a 20-unit span gives 2
                ' here, while the imperial branch gives 2 for 15 to 30.
                Dim DoubleDiff As Double = xMax - xMin
                If DoubleDiff <= 0.25 Then
                    TickInterval = 0
                ElseIf DoubleDiff >= 0.25 And DoubleDiff <= 1.5 Then
                    TickInterval = 0
                ElseIf DoubleDiff >= 1.5 And DoubleDiff <= 4.5 Then
                    TickInterval = 0
                ElseIf DoubleDiff >= 4.5 And DoubleDiff <= 10.0 Then
                    TickInterval = 0
                ElseIf DoubleDiff >= 10.0 And DoubleDiff <= 15.0 Then
                    TickInterval = 1
                ElseIf DoubleDiff >= 15.0 And DoubleDiff <= 25.0 Then
                    TickInterval = 2
                ElseIf DoubleDiff >= 25.0 And DoubleDiff <= 50.0 Then
                    TickInterval = 5
                ElseIf DoubleDiff >= 50.0 And DoubleDiff <= 100.0 Then
                    TickInterval = 10
                ElseIf DoubleDiff >= 100.0 And DoubleDiff <= 200.0 Then
                    TickInterval = 20
                ElseIf DoubleDiff >= 200.0 And DoubleDiff <= 500.0 Then
                    TickInterval = 25
                ElseIf DoubleDiff > 500.0 Then
                    TickInterval = 50
                Else
                    TickInterval = 0
                End If
            End If
        End If

        Return xticknum
    End Function


End Class
