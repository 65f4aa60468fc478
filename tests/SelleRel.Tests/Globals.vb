Imports System.Reflection
Imports Xunit
Imports SelleRel

' The tests share MainMod's global state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The arrays that MainMod.Startup sizes (Startup itself also sets WPF brushes, so the tests
''' cannot call it): every array field of MainMod gets 101 slots a dimension, which covers Max,
''' MaxPts, MaxUserPts and IdfCount.
''' </summary>
Module Globals
    Sub AllocateArrays()
        For Each f In GetType(MainMod).GetFields(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
            Dim t As Type = Nothing
            Try
                t = f.FieldType
            Catch ex As Exception ' a WPF element type (IDFColors) does not load here
            End Try
            If t IsNot Nothing AndAlso t.IsArray Then
                f.SetValue(Nothing, Array.CreateInstance(t.GetElementType(), Enumerable.Repeat(101, t.GetArrayRank()).ToArray()))
            End If
        Next
        MainMod.GoMetric = False
        MainMod.CulvNo = 1
        MainMod.ChannelNumber = 1
        InitializeUnits()
        LoadCentroid()
    End Sub
End Module
