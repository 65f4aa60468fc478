' Copies pond tables from Stag, Ele, Cta and Acst into layer 0 of Stg, Elev, Cnt, Ts and Ins, for
' each pond with a non-empty Rv entry whose StorageType(0, Y) is set.
Option Strict Off
Option Explicit On

Imports C1.WPF
Imports C1.WPF.C1Chart


Partial Public Class MainWindow
    Inherits System.Windows.Window


    Sub ConvertGPWtoHYS()
        Dim ii As Integer

        For Y = 0 To MaxPonds
            If Rv(Y) <> "" Then
                If StorageType(0, Y) Then
                    For X = 0 To Grows
                        Stg(0, X, Y) = 0
                        Elev(0, X, Y) = 0
                        Cnt(0, X, Y) = 0
                        Ins(0, X, Y) = 0
                        Ts(0, X, Y) = 0
                    Next
                    'Convert to newer format
                    For X = 0 To Grows
                        ' Stag, Ele and Acst are read at every tenth entry, so X = 3 reads index
                        ' 30, while Cta is read at X itself.
                        ii = X * 10 'Big ones have 10 stage values
                        Stg(0, X, Y) = Stag(ii, Y)
                        Elev(0, X, Y) = Ele(ii, Y)
                        Cnt(0, X, Y) = Cta(X, Y)
                        Ts(0, X, Y) = Acst(ii, Y)
                        If X > 0 Then
                            ' Ins is the change in Ts since the previous row; row 0 has no
                            ' previous row, so it gets 0.
                            Ins(0, X, Y) = Ts(0, X, Y) - Ts(0, X - 1, Y)
                        Else
                            Ins(0, X, Y) = 0
                        End If
                    Next
                End If
            End If
        Next

    End Sub


End Class
