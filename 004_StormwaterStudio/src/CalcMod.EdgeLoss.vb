' Maps MainMod.InlEdge(L) to a coefficient: 2 gives 0.7, 3 gives 0.2, and any other value,
' including 0, gives 0.5.
Option Explicit On

Imports System.Windows
Imports C1.WPF
Imports C1.WPF.FlexGrid

Partial Module CalcMod

    Public Function GeteLoss(L As Integer) As Single

        Select Case MainMod.InlEdge(L)
            Case 2
                Return 0.7
            Case 3
                Return 0.2
            Case Else
                Return 0.5
        End Select
    End Function
End Module
