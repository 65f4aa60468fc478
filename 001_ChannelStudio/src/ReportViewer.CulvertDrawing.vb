Imports System.Windows

''' <summary>
''' The culvert in the report's section drawings (see CulvertDraw).
''' </summary>
Partial Public Class ReportViewer
    Inherits Window

    Public Sub DrawCulvert(ByVal SNo As Integer, ByVal Scx As Single)
        For Each P As Shapes.Path In CulvertShapes(SNo, Scx, Function(V) CSng(XCanvasCh(V)), Function(V) CSng(YCanvasCh(V)))
            CanvasCh.Children.Add(P)
        Next
    End Sub

End Class
