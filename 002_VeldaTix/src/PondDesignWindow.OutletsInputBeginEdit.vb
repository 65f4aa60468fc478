' Blocks in-place editing of outlet grid cells whose value is a control or a Boolean; other cells
' edit normally.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Private Sub OutletsInputGrid_BeginningEdit(sender As Object, e As CellEditEventArgs) Handles OutletsInputGrid.BeginningEdit
        Dim C As Control = TryCast(OutletsInputGrid(e.Row, e.Column), Control)
        If Not IsNothing(C) Then e.Cancel = True
        Dim Value As Object = OutletsInputGrid(e.Row, e.Column)
        ' Cancel is never reset to False, so either check alone stops the edit.
        If TypeOf Value Is Boolean Then
            e.Cancel = True
        End If
    End Sub


End Class
