' Draws a pond outlet's headwall into the SchematicDiagram canvas as WPF Paths, and handles the
' window's inflow-hydrograph choice, report, help, exit and outlet drop-down buttons. DrawHeadwall
' converts elevations and distances to canvas coordinates through XCanvas and YCanvas and builds
' each shape as a path-markup string for Geometry.Parse. It picks sizes from the structure arrays
' for outlet Rno and the current view flags. It also writes the outside variables X1, X2, Y1, Y2,
' DragDeltaX and DragDeltaY, so they hold the last shape's values afterwards. The inflow handler
' clears stored results for active ponds before the trial table is rebuilt.
Imports System.Globalization
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls.Primitives

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region " Drawing Ponds "

    ''' <summary>
    ''' Centres the structure on Adj; bX, XTick and scx set only the far end of the side-view
    ''' embankment.
    ''' </summary>
    Private Sub DrawHeadwall(ByVal Adj As Single, ByVal bX As Single, ByVal XTick As Integer, ByVal scx As Single)

        Dim P As New Path
        Dim sData As String = ""
        Dim Y3 As Single = 0.0F

        P.ToolTip = CulvType(1, Rno) & " Structure"


        P.Stroke = Brushes.Gray
        P.Fill = Brushes.WhiteSmoke
        P.StrokeThickness = 2
        ' While resizing, the structure ignores the mouse so drag input goes to other elements.
        If Resize = True Then
            P.IsHitTestVisible = False
        Else
            P.IsHitTestVisible = True
        End If

        Dim Xt As Single
        If PlanView = True Then
            Xt = 0.5 * SIFeetFactor

            ' Plan width in feet is CSS times (CSN + 1) over InchesPerFt, shrunk 5% so the outline
            ' sits inside the barrel span; for example, CSS 24 and CSN 2 with 12 inches per foot
            ' gives 6 ft, drawn as 5.7 ft.
            Dim Wo As Single = ((CSS(1, Rno) * CSN(1, Rno)) + (CSS(1, Rno))) / InchesPerFt
            Wo *= 0.95

            Y1 = YCanvas(CenterY + Wo * 0.5)
            Y2 = YCanvas(CenterY - Wo * 0.5)
            Y3 = Y2

        Else

            ' In profile views the box runs from the invert elevation up to 1.5 times CSR above
            ' CSI.
            Y1 = YCanvas(Ele(0, Rno)) 'Inv Elev

            Y2 = YCanvas(CSI(1, Rno) + CSR(1, Rno) * 1.5 / InchesPerFt)
            Y3 = Y2

            If SideView = False Then
                ' Front view uses the same 95% width as plan view; side view uses a fixed
                ' thickness of half of SIFeetFactor.
                Xt = CSS(1, Rno) / InchesPerFt * CSN(1, Rno) + CSS(1, Rno) / InchesPerFt
                Xt *= 0.95
            Else
                Xt = 0.5 * SIFeetFactor
            End If

        End If


        X1 = XCanvas(0 + Adj - (Xt * 0.5))
        X2 = XCanvas(0 + Adj + (Xt * 0.5))


        ' The closed outline X1,Y1 → X1,Y2 → X2,Y2 → X2,Y1 → X1,Y1 forms the rectangle; invariant
        ' culture keeps the decimal point valid for Geometry.Parse.
        sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

        sData &= " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
        sData &= " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

        P.Data = Geometry.Parse(sData)
        SchematicDiagram.Children.Add(P)

        If PlanView = True Then
        Else
            'Top Headwall
            If SideView = True Then
                Dim P1 As New Path
                P1.StrokeThickness = 0
                P1.Fill = EmbankBrush

                P1.ToolTip = "Earth embankment"


                ' The embankment starts at the headwall's right edge and runs to XCanvas(bX +
                ' XTick * scx).
                X1 = X2
                X2 = XCanvas(bX + XTick * scx)
                Y2 = YCanvas(Ele(0, Rno) + (CurrentTopOfPond(Rno) - Ele(0, Rno)) * 0.75)

                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                sData &= " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture)

                ' This reduces to XTick * scx * 0.5 - Xt; for example, XTick 10, scx 2 and Xt 4
                ' give 6 ft of run and about 2 ft of rise.
                DragDeltaX = bX + XTick * scx - (bX + XTick * scx * 0.5 + Xt)
                DragDeltaY = DragDeltaX * 0.333 '3:1 outslope

                If DragDeltaY < 0 Then DragDeltaY = 0

                ' The rise converts to pixels through the canvas height over yMax - yMin and is
                ' subtracted because canvas Y grows downward.
                Y2 = Y3 - DragDeltaY * SchematicDiagram.Height / (yMax - yMin)

                ' On screen a smaller Y is higher, so this keeps the slope from rising past the
                ' current top of pond.
                If Y2 < YCanvas(CurrentTopOfPond(Rno)) Then Y2 = YCanvas(CurrentTopOfPond(Rno))
                sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                P1.Data = Geometry.Parse(sData)
                SchematicDiagram.Children.Add(P1)


                ' A thick, half-transparent green line traces the embankment's top edge, moved 3
                ' pixels down so it lies on the fill.
                P1 = New Path
                P1.StrokeThickness = 6
                P1.Opacity = 0.5
                P1.Stroke = Brushes.Green

                Y3 += 3
                Y2 += 3
                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y3, CultureInfo.InvariantCulture)

                sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)


                P1.Data = Geometry.Parse(sData)
                SchematicDiagram.Children.Add(P1)


                ' Dashes of 2 on and 2 off mark the pipe opening.
                Dim DoubleCollection As Object = New DoubleCollection()
                Dim P2 As New Path
                DoubleCollection.Add(2)
                DoubleCollection.Add(2)


                P2.StrokeDashArray = DoubleCollection
                P2.Stroke = Brushes.Black
                P2.StrokeThickness = 1

                sData = ""
                ' The two dashed lines sit at the invert CSI and at CSI plus CSR in feet, each
                ' spanning the headwall width.
                Y1 = YCanvas(CSI(1, Rno))
                Y2 = YCanvas(CSI(1, Rno) + CSR(1, Rno) / InchesPerFt)

                X1 = XCanvas(0 + Adj - (Xt * 0.5))
                X2 = XCanvas(0 + Adj + (Xt * 0.5))

                sData = " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y1, CultureInfo.InvariantCulture)

                sData &= " M " & Convert.ToString(X1, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)
                sData &= " L " & Convert.ToString(X2, CultureInfo.InvariantCulture) & "," & Convert.ToString(Y2, CultureInfo.InvariantCulture)

                P2.Data = Geometry.Parse(sData)
                SchematicDiagram.Children.Add(P2)
            End If

        End If


    End Sub


#End Region

#Region " Trial Ponds "

    Private Sub InflowHydcmb_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles InflowHydcmb.DropDownClosed

        ' SelectedIndex is zero-based, so the hydrograph number is one-based; with no selection
        ' SelectedIndex is -1 and InflHyd becomes 0.
        InflHyd = InflowHydcmb.SelectedIndex + 1
        Dim Ie As Integer = Idf

        ' Only active ponds 1 to Idf are reset; column 0 of each result array and hydrograph
        ' ordinates 0 to Pts are zeroed so later routing starts clean.
        For X = 1 To Ie
            If ActiveP(X) = True Then
                Qpk(0, X) = 0.0F
                Mel(0, X) = 0.0F 'Must have this for SumRes...
                Mstor(0, X) = 0.0F
                Vol(0, X) = 0.0F
                Dim Iw As Integer = Pts
                For Y = 0 To Iw
                    Hyd(Y, 0, X) = 0.0F
                Next Y
            End If
        Next X

        ' The plot is redrawn only when the outlet-trial option is showing; the table is rebuilt
        ' in every case.
        If OutletTrialRadBut.IsChecked = True Then PlotTrialHyd()

        'Need to Clear out Hydrograph for first (Trial) Pond
        'and for possible one following it in those cases where 
        'a second pond may be designed for a Draingage
        SetupTrialTable()


    End Sub

#End Region

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnPrint.Click
        ' A report needs a selected outlet (Rno not 0) and a non-empty Rv entry.
        If Rv(Rno) = "" Or Rno = 0 Then
            MessageBox.Show("Insufficient Pond Data", "Report Error", MessageBoxButton.OK, MessageBoxImage.Hand)
        Else
            ' ShowDialog blocks until the report closes, so these flags are set only while it is
            ' open and are cleared afterwards.
            Report.PondReport = True
            MyOrigin = "PondWindow"
            Dim ReportForm As New PondReportWindow
            ReportForm.ShowDialog()
            Report.PondReport = False
            MyOrigin = ""
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnHelp.Click
        GetHelp()
    End Sub

    Private Sub MenuExit_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Left-clicking the button opens its context menu, which otherwise opens only on right-click.
    ''' </summary>
    Private Sub OrificeDropDown_Click(sender As Object, e As RoutedEventArgs) Handles OrificeDropDown.Click
        OrificeDropDown.ContextMenu.IsOpen = True
    End Sub

    Private Sub WeirDropDown_Click(sender As Object, e As RoutedEventArgs) Handles WeirDropDown.Click
        WeirDropDown.ContextMenu.IsOpen = True
    End Sub

End Class
