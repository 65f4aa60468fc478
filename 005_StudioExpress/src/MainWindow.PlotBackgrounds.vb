' Picks what to draw for the selected item of a design task, using the task name, that item's type
' code and which section, rating or stage-storage toggle is checked. A type code of 0 goes to a
' background routine, which clears the task's canvas so only its scroll viewer remains, and the
' branch then hides the task's dock panel and label. Other codes go to diagram routines that draw
' the plot. Each background routine clears the canvas, sizes the viewer to the canvas, pins it at
' the top-left corner and adds it back.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits Window

#Region "Reveal results for selected item"

    ''' <summary>
    ''' Task must equal one of the six names in the Select Case below. Any other string changes
    ''' nothing.
    ''' </summary>
    Public Sub NothingToPlot(ByVal Task As String)
        Select Case Task
            Case "Channel"
                ' The panel is shown before the type is checked, so every diagram branch leaves it
                ' visible and only the type 0 branch hides it again.
                ChDockPanel.Visibility = Visibility.Visible
                ' IsChecked is a nullable Boolean, and in an If a value of Nothing counts as
                ' False. An unset toggle therefore falls through to the ElseIf.
                If BtnChSection.IsChecked Then
                    ' The type code is read from ChType at the current channel index ChNo. For
                    ' example, a code of 7 reaches the shared pipe routine. A code outside 0 to 9
                    ' matches no case, so nothing is drawn and the panel stays visible.
                    Select Case ChType(ChNo)
                        Case 0
                            PlotChBackground()
                            ChDockPanel.Visibility = Visibility.Hidden
                            ChTvLabel.Visibility = Visibility.Hidden
                            Exit Sub
                        Case 1
                            PlotChRectDiagram()
                            Exit Sub
                        Case 2
                            PlotChTrapDiagram()
                            Exit Sub
                        Case 3
                            PlotChTriangDiagram()
                            Exit Sub
                        Case 4
                            PlotChUserDefDiagram()
                            Exit Sub
                        Case 5
                            PlotChParabolicDiagram()
                            Exit Sub
                        ' Codes 6, 7, 8 and 9 all share one pipe drawing routine.
                        Case 6, 7, 8, 9
                            PlotChPipeDiagram()
                            Exit Sub
                    End Select
                ElseIf BtnChRating.IsChecked Then
                    ' In rating mode, every nonzero code goes to the same rating routine,
                    ' including codes the section branch has no case for.
                    Select Case ChType(ChNo)
                        Case 0
                            PlotChBackground()
                            ChDockPanel.Visibility = Visibility.Hidden
                            ChTvLabel.Visibility = Visibility.Hidden
                            Exit Sub
                        Case Else
                            PlotChRatingDiagram()
                    End Select
                End If
            Case "Weir"
                WrDockPanel.Visibility = Visibility.Visible
                If BtnWeirSection.IsChecked Then
                    ' As with channels, a weir code with no matching case draws nothing and leaves
                    ' the dock panel visible.
                    Select Case WrType(WrNo)
                        Case 0
                            PlotWrBackground()
                            WrDockPanel.Visibility = Visibility.Hidden
                            WrTvLabel.Visibility = Visibility.Hidden
                            Exit Sub
                        ' Codes 1 and 2 share the rectangular weir diagram.
                        Case 1, 2
                            PlotWrRectDiagram()
                            Exit Sub
                        Case 3
                            PlotWrTrapDiagram()
                            Exit Sub
                        Case 4
                            PlotWrVnotchDiagram()
                            Exit Sub
                        Case 5
                            PlotWrCompoundDiagram()
                    End Select
                ElseIf BtnWeirRating.IsChecked Then
                    Select Case WrType(WrNo)
                        Case 0
                            PlotWrBackground()
                            WrDockPanel.Visibility = Visibility.Hidden
                            WrTvLabel.Visibility = Visibility.Hidden
                            Exit Sub
                        Case Else
                            PlotWrRatingDiagram()
                    End Select
                End If
            Case "Orifice"
                OrDockPanel.Visibility = Visibility.Visible
                If BtnOrSection.IsChecked Then
                    ' Orifice codes 1 and 2 share the circular diagram, and code 3 draws the plate
                    ' diagram.
                    Select Case OrType(OrNo)
                        Case 0
                            PlotOrifBackground()
                            OrDockPanel.Visibility = Visibility.Hidden
                            OrTvLabel.Visibility = Visibility.Hidden
                            Exit Sub
                        Case 1, 2
                            PlotOrCirDiagram()
                            Exit Sub
                        Case 3
                            PlotOrPlateDiagram()
                    End Select
                ElseIf BtnOrRating.IsChecked Then
                    Select Case OrType(OrNo)
                        Case 0
                            PlotOrifBackground()
                            OrDockPanel.Visibility = Visibility.Hidden
                            OrTvLabel.Visibility = Visibility.Hidden
                            Exit Sub
                        Case Else
                            PlotOrRatingDiagram()
                    End Select
                End If
            Case "Inlet"
                ' These two surface flags are cleared on every Inlet call, before any type is
                ' checked, so they are reset even when only the background is drawn.
                IsPanningSurface = False
                IsEditingSurface = False
                InDockPanel.Visibility = Visibility.Visible
                If BtnInSection.IsChecked Then
                    ' Inlet codes 1 to 3 share the curb inlet diagram.
                    Select Case Inltype(InNo)
                        Case 0
                            PlotInletBackground()
                            InDockPanel.Visibility = Visibility.Hidden
                            InTvLabel.Visibility = Visibility.Hidden
                            Exit Sub
                        Case 1, 2, 3
                            PlotCurbInletDiagram()
                            Exit Sub
                        Case 4
                            PlotDropCurbDiagram()
                            Exit Sub
                        Case 5
                            PlotDropGrateDiagram()
                    End Select
                ElseIf BtnInRating.IsChecked Then
                    Select Case Inltype(InNo)
                        Case 0
                            PlotInletBackground()
                            InDockPanel.Visibility = Visibility.Hidden
                            InTvLabel.Visibility = Visibility.Hidden
                            Exit Sub
                        Case Else
                            PlotInRatingDiagram()
                    End Select
                End If
            Case "Hydrology"
                ' Hydrology has no section or rating toggle and no dock panel. Only the label is
                ' hidden for type 0, and codes above 3 draw nothing.
                Select Case HydType(HyNo)
                    Case 0
                        PlotHydBackground()
                        HyLabel.Visibility = Visibility.Hidden
                    Case 1, 2, 3
                        PlotHydDiagram()
                End Select
            Case "Groundwater"
                ' Groundwater does not look at a type code. The stage-storage toggle is the only
                ' choice that draws something other than the retention pond diagram, which also
                ' covers the case where no toggle is checked.
                If BtnGwSection.IsChecked Then
                    PlotRetPondDiagram()
                ElseIf BtnGwStageStor.IsChecked Then
                    PlotGwSSDiagram()
                Else
                    PlotRetPondDiagram()
                End If
        End Select
    End Sub

#Region "Plot backgrounds"

    ''' <summary>
    ''' Clear removes every child of the canvas, including the scroll viewer itself. That is what
    ''' lets Add accept the viewer again, because WPF throws when an element that is already a child
    ''' of a panel is added a second time.
    ''' </summary>
    Private Sub PlotWrBackground()
        Dim scrollViewer = WrScroll
        CanvasWr.Children.Clear()
        ' The viewer takes the canvas's Width and Height as they are set. If those are not set,
        ' they are NaN and the viewer is left with automatic sizing.
        scrollViewer.Width = CanvasWr.Width
        scrollViewer.Height = CanvasWr.Height
        Canvas.SetLeft(scrollViewer, 0)
        Canvas.SetTop(scrollViewer, 0)
        CanvasWr.Children.Add(scrollViewer)
    End Sub


    ''' <summary>
    ''' Runs the same clear, size, position and re-add steps on the orifice canvas and its viewer.
    ''' </summary>
    Private Sub PlotOrifBackground()
        Dim scrollViewer = OrScroll
        CanvasOr.Children.Clear()
        scrollViewer.Width = CanvasOr.Width
        scrollViewer.Height = CanvasOr.Height
        Canvas.SetLeft(scrollViewer, 0)
        Canvas.SetTop(scrollViewer, 0)
        CanvasOr.Children.Add(scrollViewer)
    End Sub

    ''' <summary>
    ''' Runs the same steps on the inlet canvas and its viewer.
    ''' </summary>
    Private Sub PlotInletBackground()
        Dim scrollViewer = InScroll
        CanvasIn.Children.Clear()
        scrollViewer.Width = CanvasIn.Width
        scrollViewer.Height = CanvasIn.Height
        Canvas.SetLeft(scrollViewer, 0)
        Canvas.SetTop(scrollViewer, 0)
        CanvasIn.Children.Add(scrollViewer)
    End Sub


    ''' <summary>
    ''' Runs the same steps on the channel canvas and its viewer.
    ''' </summary>
    Private Sub PlotChBackground()
        Dim scrollViewer = ChScroll
        CanvasCh.Children.Clear()
        scrollViewer.Width = CanvasCh.Width
        scrollViewer.Height = CanvasCh.Height
        Canvas.SetLeft(scrollViewer, 0)
        Canvas.SetTop(scrollViewer, 0)
        CanvasCh.Children.Add(scrollViewer)
    End Sub


    ''' <summary>
    ''' Runs the same steps on the hydrology canvas and its viewer.
    ''' </summary>
    Private Sub PlotHydBackground()
        Dim scrollViewer = HyScroll
        CanvasHy.Children.Clear()
        scrollViewer.Width = CanvasHy.Width
        scrollViewer.Height = CanvasHy.Height
        Canvas.SetLeft(scrollViewer, 0)
        Canvas.SetTop(scrollViewer, 0)
        CanvasHy.Children.Add(scrollViewer)
    End Sub


    ''' <summary>
    ''' Runs the same steps on the groundwater canvas and its viewer.
    ''' </summary>
    Private Sub PlotGwBackground()
        Dim scrollViewer = GwScroll
        CanvasGw.Children.Clear()
        scrollViewer.Width = CanvasGw.Width
        scrollViewer.Height = CanvasGw.Height
        Canvas.SetLeft(scrollViewer, 0)
        Canvas.SetTop(scrollViewer, 0)
        CanvasGw.Children.Add(scrollViewer)
    End Sub


#End Region

#End Region

End Class
