Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits Window

#Region "Global Declarations"

#End Region

#Region "Manufactured UG Layout"

    'Generic cross-section used for editing layouts

    'called in response to clicking on canvas. Used to toggle between Plan and Section views
    Private Sub CanvasUGL_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles CanvasUGL.MouseDown

        Dim HitPath As HitTestResult

        'get mouse position, detect if mouse is over one of the view labels
        MousePoint = Mouse.GetPosition(CanvasUGL)
        HitPathName = ""

        HitPath = VisualTreeHelper.HitTest(CanvasUGL, MousePoint)
        ' Only an exact TextBlock hit counts, and only the names "Plan" and "Section" change the
        ' view.
        If HitPath.VisualHit.GetType Is GetType(TextBlock) Then
            HitPathName = CStr(HitPath.VisualHit.GetValue(FrameworkElement.NameProperty))
            'if clicked on Plan then set SectionView=false
            If HitPathName = "Plan" Then
                SectionView = False
                ' Clearing the editing flag lets the redraw recompute plotting limits for the new
                ' view.
                IsEditingUGLay = False
                ' The plan is redrawn with the manufacturer layout or the generic layout,
                ' depending on UGByManuf.
                If UGByManuf(Rno) Then
                    DrawUGLayout()
                Else
                    DrawUGGenericLayout()
                End If
                'If clicked on Section then set SectionView=true
            ElseIf HitPathName = "Section" Then
                IsEditingUGLay = False
                SectionView = True
                DrawUGSection()
            End If
        End If

    End Sub

    Private Sub CanvasUGL_MouseMove(sender As Object, e As MouseEventArgs) Handles CanvasUGL.MouseMove

        'update the mouse location
        MousePoint = Mouse.GetPosition(CanvasUGL)
        ' X is converted from canvas pixels to world units with the current plotting limits.
        UgXAxisLabel.Content = "X = " & Format(XWorldUGL(CSng(MousePoint.X)), UnitFormat) & " " & UnitFeet
        ' In section view the Y readout is offset by the encasement elevation, or by the invert
        ' when there is no stone, so it reads as an elevation. Plan Y is shown unshifted.
        If SectionView Then
            If UGByManuf(Rno) Then
                UgYAxisLabel.Content = "Y = " & Format(YWorldUGL(CSng(MousePoint.Y)) + UGEncElev(Rno), UnitFormat) & " " & UnitFeet
            Else
                If UGEncasement(Rno) Then
                    UgYAxisLabel.Content = "Y = " & Format(YWorldUGL(CSng(MousePoint.Y)) + UGEncElev(Rno), UnitFormat) & " " & UnitFeet
                Else
                    UgYAxisLabel.Content = "Y = " & Format(YWorldUGL(CSng(MousePoint.Y)) + UGInv(Rno), UnitFormat) & " " & UnitFeet
                End If
            End If
        Else
            UgYAxisLabel.Content = "Y = " & Format(YWorldUGL(CSng(MousePoint.Y)), UnitFormat) & " " & UnitFeet
        End If

    End Sub

#End Region


End Class
