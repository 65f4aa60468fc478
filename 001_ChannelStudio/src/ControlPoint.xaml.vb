' Dialog for entering the X and Y coordinates of one georeference control point, held in the
' shared ControlPtX and ControlPtY arrays at slot ControlPtIndex. OK stores the values; Cancel or
' any other close zeroes that slot and lowers ControlPtIndex by one, and ExitFromMenu keeps the
' Closing handler from repeating what the buttons already did.
Option Explicit On

Imports System.ComponentModel
Imports System.Windows

Class ControlPoint
    Dim ExitFromMenu As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Dim workingHeight As Double = SystemParameters.WorkArea.Height
        Dim workingWidth As Double = SystemParameters.WorkArea.Width
        Me.WindowState = WindowState.Normal
        Left = (workingWidth - Width) * 0.5
        ' Places the window 30% of the way down the spare height, so a work area 1000 high and a
        ' window 400 high give Top = 180.
        Top = (workingHeight - Height) * 0.3
        If Top < 0 Or Left < 0 Then WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
    End Sub

    Private Sub CancelBut_Click(sender As Object, e As RoutedEventArgs) Handles CancelBut.Click
        ControlPtX(ControlPtIndex) = 0
        ControlPtY(ControlPtIndex) = 0
        ControlPtIndex -= 1
        ExitFromMenu = True
        Me.Close()

    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click

        ' Val yields 0 for blank or non-numeric text, so such input is rejected, and so is a
        ' coordinate of exactly 0.
        If Val(xText.Text) = 0 Or Val(YText.Text) = 0 Then
            Msg = "Invalid control point."
            MessageBox.Show(Msg, "Georeference Background Map", MessageBoxButton.OK)
            xText.Focus()
            Exit Sub
        End If

        ControlPtX(ControlPtIndex) = Val(xText.Text)
        ControlPtY(ControlPtIndex) = Val(YText.Text)
        ExitFromMenu = True
        Me.Close()

    End Sub

    Private Sub ControlPoint_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Title = "Add Georeference Control Point " & ControlPtIndex.ToString

        Select Case ControlPtIndex
            Case 1
                ' Pre-fills only when both stored values are nonzero.
                If ControlPtX(1) <> 0 And ControlPtY(1) <> 0 Then
                    xText.Text = ControlPtX(1).ToString
                    YText.Text = ControlPtY(1).ToString
                End If
            Case 2
                If ControlPtX(2) <> 0 And ControlPtY(2) <> 0 Then
                    xText.Text = ControlPtX(2).ToString
                    YText.Text = ControlPtY(2).ToString
                End If
        End Select
        xText.Focus()

    End Sub

    Private Sub ControlPoint_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing

        If ExitFromMenu = False Then
            ControlPtX(ControlPtIndex) = 0
            ControlPtY(ControlPtIndex) = 0
            ControlPtIndex -= 1
        End If

    End Sub
End Class
