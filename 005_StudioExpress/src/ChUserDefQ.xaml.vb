Imports C1.WPF.FlexGrid

''' <summary>
''' User-defined flows of the current channel, weir, orifice or inlet, as UserDefQOrigin names
''' it: up to MaxUserQs descriptions and flows, kept in the *UserQsID and *UserQs arrays.
''' </summary>
Public Class ChUserDefQ

    ' The arrays and item number that UserDefQOrigin points at.
    Private Sub GetArrays(ByRef Qs(,) As Single, ByRef Ids(,) As String, ByRef No As Integer)
        Select Case UserDefQOrigin
            Case "Weir" : Qs = WrUserQs : Ids = WrUserQsID : No = WrNo
            Case "Orifice" : Qs = OrUserQs : Ids = OrUserQsID : No = OrNo
            Case "Inlet" : Qs = InUserQs : Ids = InUserQsID : No = InNo
            Case Else : Qs = ChUserQs : Ids = ChUserQsID : No = ChNo
        End Select
    End Sub

    Private Sub ChUserDefQ_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim Qs(,) As Single = Nothing, Ids(,) As String = Nothing, No As Integer
        GetArrays(Qs, Ids, No)
        Title = "User Defined Flows - " & UserDefQOrigin & " " & No
        DefQGrid.Columns.Add(New Column())
        DefQGrid.Columns.Add(New Column())
        DefQGrid.Columns(0).Width = New GridLength(175)
        DefQGrid.ColumnHeaders(0, 0) = "Description"
        DefQGrid.ColumnHeaders(0, 1) = "Flow (" & UnitQ & ")"
        DefQGrid.IsReadOnly = False
        For ItemIndex = 1 To MaxUserQs
            DefQGrid.Rows.Add(New Row())
            DefQGrid.RowHeaders(ItemIndex - 1, 0) = Format(ItemIndex, "0")
            DefQGrid(ItemIndex - 1, 0) = Ids(ItemIndex, No)
            ' A zero flow is shown blank.
            If Qs(ItemIndex, No) <> 0 Then DefQGrid(ItemIndex - 1, 1) = Format(Qs(ItemIndex, No), UnitFormat)
        Next
        DefQGrid.Select(0, 0)
    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        Dim Qs(,) As Single = Nothing, Ids(,) As String = Nothing, No As Integer
        GetArrays(Qs, Ids, No)
        For ItemIndex = 1 To MaxUserQs
            Ids(ItemIndex, No) = CStr(DefQGrid(ItemIndex - 1, 0))
            ' Flows are read in the culture they are shown in, other text as Val reads it. Blank or
            ' negative flows are stored as zero.
            If Not Single.TryParse(CStr(DefQGrid(ItemIndex - 1, 1)), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, Qs(ItemIndex, No)) Then Qs(ItemIndex, No) = Val(DefQGrid(ItemIndex - 1, 1))
            If Qs(ItemIndex, No) < 0 Then Qs(ItemIndex, No) = 0
        Next
        DialogResult = True
    End Sub

    Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click
        ' Only the grid is blanked; the stored flows change on OK.
        For ItemIndex = 1 To MaxUserQs
            DefQGrid(ItemIndex - 1, 0) = ""
            DefQGrid(ItemIndex - 1, 1) = ""
        Next
    End Sub

End Class
