Imports System.Reflection
Imports Xunit
Imports VeldaTix

' The tests share MainMod's global state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The arrays that MainMod.StartUp sizes (StartUp also makes WPF brushes and reads My.Settings, so
''' the tests cannot call it): every array field of MainMod that StartUp leaves to size gets 101 slots a dimension (2 for
''' the four-dimensional modified-rational arrays), with Pts cut to 100 to fit. One 100-year frequency
''' slot (1) is active, at a one-minute time step, in U.S. units.
''' </summary>
Module Globals
    Private Fixed As List(Of FieldInfo) ' arrays that MainMod's initialisers fill (UE)

    Sub AllocateArrays()
        Dim first As Boolean = Fixed Is Nothing
        If first Then Fixed = New List(Of FieldInfo)
        For Each f In GetType(MainMod).GetFields(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
            Try
                Dim t As Type = f.FieldType
                If first AndAlso t.IsArray AndAlso f.GetValue(Nothing) IsNot Nothing Then Fixed.Add(f)
                If t.IsArray AndAlso Not Fixed.Contains(f) Then
                    Dim n As Integer = If(t.GetArrayRank() > 3, 2, 101)
                    f.SetValue(Nothing, Array.CreateInstance(t.GetElementType(), Enumerable.Repeat(n, t.GetArrayRank()).ToArray()))
                End If
            Catch ex As Exception ' a WPF element type (IDFColors, PlanLabel) does not load here
            End Try
        Next
        Pts = 100 : MaxHyd = 100 : Idf = 8 : Dur = 1 : HNo = 1
        GoMetric = False
        InitializeUnits()
        ActiveP(1) = True
    End Sub

    ''' <summary>A triangular inflow on hydrograph h, frequency 1: 0 at minute 0, peak q at 10, 0 at 30.</summary>
    Sub Triangle(h As Integer, q As Single)
        For x = 0 To 30
            Hyd(x, h, 1) = If(x <= 10, q * x / 10, q * (30 - x) / 20)
        Next
        Qpk(h, 1) = q : Tpk(h, 1) = 10 : Vol(h, 1) = q * 15 * 60
    End Sub

    ''' <summary>Pond 1 with rows 0 to n, 0.1 ft apart from elevation 100, under a level plan of 1000 sq ft (100 cu ft a row).</summary>
    Sub Pond(n As Integer)
        PondPts = n : Rno = 1
        For i As Integer = 0 To n
            Ele(i, 1) = 100 + i / 10 : Stag(i, 1) = i / 10 : Acst(i, 1) = 100 * i : Cta(i, 1) = 1000
        Next
    End Sub
End Module
