' Closing the shape list on Circular copies grid value (2,0) into (4,0), then focuses the grid and
' selects (5,0).
Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region "Storage Units"
#End Region
    Private Sub cmbShape_DropDownClosed(ByVal sender As Object, ByVal e As EventArgs) Handles cmbShape.DropDownClosed
        ' Any other selection leaves the grid and focus unchanged.
        If cmbShape.SelectedItem = "Circular" Then
            PondGrid(4, 0) = PondGrid(2, 0)
            PondGrid.Focus()
            PondGrid.Select(5, 0, True)
        End If
    End Sub
End Class
