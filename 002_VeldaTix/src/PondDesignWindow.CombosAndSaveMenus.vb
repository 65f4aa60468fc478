' Fills the hydrograph pick-lists for trial routing and estimated storage, centres the pond
' diagram images and shows the one for the chosen storage type, and sends each chart-save menu
' item to SaveChart. The combo loaders read shared state (HNo, Rno, MaxHyd, HydType, HydName,
' HydNamePrefix, InflowA, EstStorInflow, EstStorTarget). Each loader clears and rebuilds its list,
' then sets SelectedIndex from a stored 1-based hydrograph number. SetPondDiagramImage relies on
' StorageIndex and UGByManuf(Rno) already being set.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits Window

#Region "Trial Route"
#End Region

    ''' <summary>
    ''' Lists hydrographs 1 through HNo-1 as inflow choices for the routing at HNo, so item i holds
    ''' hydrograph i+1. For example, HNo=4 with InflowA(4)=2 gives three items and selects the
    ''' second.
    ''' </summary>
    Sub LoadTRInflowHydComboBox()
        InflowHydcmb.Items.Clear()
        Dim Typ As String = ""

        '*** Set inflow index ***
        InflHyd = InflowA(HNo)

        '*** Load inflow combobox ***
        For X = 1 To HNo - 1
            Select Case HydName(X)
                ' An unnamed hydrograph, either blank or still holding the "<name>" text, is shown
                ' by its type instead.
                Case "", "<name>" : Typ = HydType(X)
                Case Else
                    Typ = HydName(X)
                    ' A positive prefix index puts the looked-up prefix text in front of the name.
                    If HydNamePrefix(X) > 0 Then Typ = GetHydNamePrefix(HydNamePrefix(X)) & " " & Typ
            End Select
            ' Items read like "3 - name", and the "##0" format writes the number without padding.
            InflowHydcmb.Items.Add(Format(X, "##0") & " - " & Typ)
        Next
        ' Zero means no inflow is set yet, so hydrograph 1 is chosen and the value is stored back
        ' into InflHyd.
        If InflHyd = 0 Then InflHyd = 1
        InflowHydcmb.SelectedIndex = InflHyd - 1
    End Sub

    ''' <summary>
    ''' Both combos cover hydrographs 1 up to the highest slot with a non-empty type. Unused slots
    ''' in between get an "Empty" item, so each item's position still matches its hydrograph number.
    ''' Y starts at 1, so even with no hydrographs one "Empty" item is added.
    ''' </summary>
    Sub LoadEstStorComboBoxes()
        'est stor
        EstStorInflowcmb.Items.Clear()

        '*** Find last used hydrograph ***
        Y = 1
        ' Scanning down from MaxHyd, the first non-empty type marks the last used hydrograph.
        For X = MaxHyd To 1 Step -1
            If HydType(X) <> "" Then
                Y = X : Exit For
            End If
        Next

        '*** Load inflow combobox ***
        Dim Typ As String
        For X = 1 To Y
            If HydType(X) <> "" Then
                Typ = HydName(X)
                If HydNamePrefix(X) > 0 Then Typ = GetHydNamePrefix(HydNamePrefix(X)) & " " & Typ
                EstStorInflowcmb.Items.Add(Format(X, "##0") & " - " & HydType(X) & " - " & Typ)
            Else : EstStorInflowcmb.Items.Add("Empty")
            End If
        Next
        ' An unset (zero) inflow defaults to hydrograph 1 and is written back into
        ' EstStorInflow(Rno) before it is used as index minus one.
        If EstStorInflow(Rno) = 0 Then EstStorInflow(Rno) = 1
        EstStorInflowcmb.SelectedIndex = EstStorInflow(Rno) - 1

        'target combobox
        EstStorTargetcmb.Items.Clear()
        ' This fixed first item moves every hydrograph down one place, so hydrograph X sits at
        ' index X. EstStorTarget(Rno) can then be used directly as SelectedIndex, with 0 selecting
        ' entered target flows.
        EstStorTargetcmb.Items.Add("Enter Target Qs")
        '*** Find last used hydrograph ***
        Y = 1
        ' The same last-used scan is repeated, with Y reset first.
        For X = MaxHyd To 1 Step -1
            If HydType(X) <> "" Then
                Y = X : Exit For
            End If
        Next

        '*** Load target combobox ***
        For X = 1 To Y
            If HydType(X) <> "" Then
                Dim HName As String = HydName(X)
                If HydNamePrefix(X) > 0 Then HName = GetHydNamePrefix(HydNamePrefix(X)) & " " & HName
                EstStorTargetcmb.Items.Add(Format(X, "##0") & " - " & HydType(X) & " - " & HName)
            Else : EstStorTargetcmb.Items.Add("Empty")
            End If
        Next
        ' No default is needed here because 0 is a valid choice. For example, a target of 3
        ' selects the item "3 - type - name".
        EstStorTargetcmb.SelectedIndex = EstStorTarget(Rno)
    End Sub


    Private Sub FinishBut_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles FinishBut.Click
        Close()
    End Sub

    ''' <summary>
    ''' Centres each of the five diagram images on the PondDiagram canvas, then shows only the image
    ''' that matches StorageIndex.
    ''' </summary>
    Sub SetPondDiagramImage()

        'get canvas size
        Dim Width As Double = PondDiagram.ActualWidth
        Dim Height As Double = PondDiagram.ActualHeight

        'if canvas is not be rendered (off the screen), get info from an another object
        If Width = 0 Then
            ' ActualWidth is still 0 before the canvas is laid out, so EstStorChart's size is used
            ' instead. The images are also sized to it, which makes each centring offset come out
            ' as 0.
            Width = EstStorChart.ActualWidth
            ContourImage.Width = Width
            TrapezoidImage.Width = Width
            ManualImage.Width = Width
            ChamberImage.Width = Width
            ManufChamberImage.Width = Width
        End If
        If Height = 0 Then
            Height = EstStorChart.ActualHeight
            ContourImage.Height = Height
            TrapezoidImage.Height = Height
            ManualImage.Height = Height
            ChamberImage.Height = Height
            ManufChamberImage.Height = Height
        End If

        'set image locations
        ContourImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (ContourImage.Width * 0.5))
        ' Each offset is half the canvas size minus half the image size. For example, a canvas 400
        ' high with an image 300 high gives a Top of 50.
        ContourImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (ContourImage.Height * 0.5))
        TrapezoidImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (TrapezoidImage.Width * 0.5))
        TrapezoidImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (TrapezoidImage.Height * 0.5))
        ManualImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (ManualImage.Width * 0.5))
        ManualImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (ManualImage.Height * 0.5))
        ChamberImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (ChamberImage.Width * 0.5))
        ChamberImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (ChamberImage.Height * 0.5))
        ManufChamberImage.SetValue(Canvas.LeftProperty, 0.0 + (Width * 0.5) - (ManufChamberImage.Width * 0.5))
        ManufChamberImage.SetValue(Canvas.TopProperty, 0.0 + (Height * 0.5) - (ManufChamberImage.Height * 0.5))

        'set visibility
        Select Case StorageIndex
            Case 0 'contour
                ContourImage.Visibility = Visibility.Visible
                TrapezoidImage.Visibility = Visibility.Hidden
                ManualImage.Visibility = Visibility.Hidden
                ChamberImage.Visibility = Visibility.Hidden
                ManufChamberImage.Visibility = Visibility.Hidden
            Case 1 'trapezoid
                ContourImage.Visibility = Visibility.Hidden
                TrapezoidImage.Visibility = Visibility.Visible
                ManualImage.Visibility = Visibility.Hidden
                ChamberImage.Visibility = Visibility.Hidden
                ManufChamberImage.Visibility = Visibility.Hidden
            Case 2 'uniform
                ContourImage.Visibility = Visibility.Hidden
                TrapezoidImage.Visibility = Visibility.Hidden
                ManualImage.Visibility = Visibility.Hidden

                ' For uniform storage, UGByManuf for the current Rno decides which of the two
                ' chamber images is shown.
                If UGByManuf(Rno) = True Then 'manuf storage
                    ChamberImage.Visibility = Visibility.Hidden
                    ManufChamberImage.Visibility = Visibility.Visible
                Else 'chamber storage
                    ChamberImage.Visibility = Visibility.Visible
                    ManufChamberImage.Visibility = Visibility.Hidden
                End If
            Case 3 'manual entry
                ContourImage.Visibility = Visibility.Hidden
                TrapezoidImage.Visibility = Visibility.Hidden
                ManualImage.Visibility = Visibility.Visible
                ChamberImage.Visibility = Visibility.Hidden
                ManufChamberImage.Visibility = Visibility.Hidden
            ' An index outside 0–3 hides every image.
            Case Else 'something messed up
                ContourImage.Visibility = Visibility.Hidden
                TrapezoidImage.Visibility = Visibility.Hidden
                ManualImage.Visibility = Visibility.Hidden
                ChamberImage.Visibility = Visibility.Hidden
                ManufChamberImage.Visibility = Visibility.Hidden
        End Select
    End Sub


    ''' <summary>
    ''' Each save-menu handler passes SaveChart a fixed key that names the chart to save.
    ''' </summary>
    Private Sub MenuSaveEstStor_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveEstStor.Click
        SaveChart("EstStorChart")
    End Sub

    Private Sub MenuSavePondChart_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSavePondChart.Click
        SaveChart("Pond2DChart")
    End Sub

    Private Sub MenuSaveStgVDTChart_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveStgVDTChart.Click
        SaveChart("StageVDTChart")
    End Sub

    Private Sub MenuSaveStgVQChart_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveStgVQChart.Click
        SaveChart("StageVQChart")
    End Sub

    Private Sub MenuSaveSchematic_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveSchematic.Click
        SaveChart("Schematic")
    End Sub

    Private Sub MenuSaveDTChart_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveDTChart.Click
        SaveChart("DTChart")
    End Sub

    Private Sub MenuSaveUGLayout_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSaveUGLayout.Click
        SaveChart("ChambersChart")
    End Sub

    Private Sub MenuSavePondPlan_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSavePondPlan.Click
        SaveChart("PondPlanChart")
    End Sub

    Private Sub MenuSavePondPlPr_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuSavePondPlPr.Click
        SaveChart("PondPlPrChart")
    End Sub


End Class
