' Copies one computed discharge series from the outlets output grid into the KnownQ array for the
' current record Rno, so that series can be used as user-defined discharge data. The user picks a
' grid column and confirms it. The column header selects the source array, and the outlet view is
' then switched to "User" and its input and output grid are rebuilt.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window


    Private Sub MenuCopytoUser_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopytoUser.Click
        Dim g, Dir As Integer
        Dim VarName As String
        g = OutletsOutputGrid.Selection.Column
        ' Only columns after index 2 can be copied, and only when the index is below the column
        ' count. Selecting a leading column does nothing and shows no prompt.
        If g > 2 And g < OutletsOutputGrid.Columns.Count Then
            VarName = OutletsOutputGrid.ColumnHeaders(0, g)
            Msg = "Transfer " & OutletsOutputGrid.ColumnHeaders(0, g) & " discharge data to User?"
            Dim result As Object = MessageBox.Show(Msg, "Copy Discharge Data To User", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If result = MessageBoxResult.No Then
                Exit Sub
            End If
            ' The target is cleared first, across every stage point 0..PondPts. If the header
            ' matches no case below, the user series stays all zero.
            For Dir = 0 To PondPts : KnownQ(Dir, Rno) = 0.0 : Next
            Select Case VarName
                Case "Culvert"
                    ' The second index of QCulv selects the structure: 1 is the culvert, 2–4 are
                    ' orifices 1–3 (shown below), and 5 is the perforation.
                    For Dir = 0 To PondPts : KnownQ(Dir, Rno) = QCulv(Dir, 1, Rno) : Next Dir
                Case "Orifice 1"
                    For Dir = 0 To PondPts : KnownQ(Dir, Rno) = QCulv(Dir, 2, Rno) : Next Dir
                Case "Orifice 2"
                    For Dir = 0 To PondPts : KnownQ(Dir, Rno) = QCulv(Dir, 3, Rno) : Next Dir
                Case "Orifice 3"
                    For Dir = 0 To PondPts : KnownQ(Dir, Rno) = QCulv(Dir, 4, Rno) : Next Dir
                Case "Weir 1"
                    For Dir = 0 To PondPts : KnownQ(Dir, Rno) = QWeir(Dir, 1, Rno) : Next Dir
                Case "Weir 2"
                    For Dir = 0 To PondPts : KnownQ(Dir, Rno) = QWeir(Dir, 2, Rno) : Next Dir
                Case "Weir 3"
                    For Dir = 0 To PondPts : KnownQ(Dir, Rno) = QWeir(Dir, 3, Rno) : Next Dir
                Case "Perf"
                    For Dir = 0 To PondPts : KnownQ(Dir, Rno) = QCulv(Dir, 5, Rno) : Next Dir
                Case "Exfil"
                    For Dir = 0 To PondPts : KnownQ(Dir, Rno) = QExfil(Dir, Rno) : Next Dir
                Case "Total Q"
                    ' "Total Q" copies the combined discharge Dis rather than a single structure's
                    ' flow.
                    For Dir = 0 To PondPts : KnownQ(Dir, Rno) = Dis(Dir, Rno) : Next Dir
            End Select
            OutletsButtonSet(6)
            OutletType = "User"
            Call SetupOutletsInput()
            Call SetupOutletsOutputGrid()
            ' The copy only fills KnownQ, and the message tells the user to click Add/Update to
            ' finalize it.
            MainMod.Msg = "Transfer of " & VarName & " Data Complete." & vbCr & vbCr & "Please click [Add/Update] to finalize."
            MessageBox.Show(MainMod.Msg, "Copy Discharge Data To User", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub

End Class
