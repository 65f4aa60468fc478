' Places cross-section lines on the plan canvas and handles several menu commands. A river station
' is turned into a fraction of the branch length. RGeometry gives the point and tangent at that
' fraction. A line perpendicular to the tangent is then stored for section SecNo, running SecLen
' world units to each side, with a marker point SecCirRad further out. SetSectionsRASGIS stores
' only the coordinates. SetSectionAutomatically also records the station, fills in zero reach
' lengths and redraws. The menu handlers import RASGIS data, turn the drawn canvas into the
' background of a new project, and set ineffective-flow banks for SecNo.
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Math
Imports System.Windows.Ink
Imports System.Windows.Documents
Imports System.Xml.Serialization
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Imports System.Windows.Interop
Imports C1.WPF.FlexGrid
Imports C1.WPF

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub SetSectionsRASGIS(ByVal NewSta As Single)

        Dim i As Integer
        Dim BranchLen As Single
        Dim Point As System.Windows.Point
        Dim Tangent As System.Windows.Point
        Dim Fraction As Double
        Dim SecSlope As Single
        Dim SecInvSlope As Single

        i = SecNo
        BranchLen = 0
        ' BranchLen ends as the sum of the last chain of reaches in which each reach X drains to
        ' X-1; any reach that breaks the chain restarts the sum. With ChRlc = 100, 200, 300 and
        ' reaches 2 and 3 chained, the total is 600, so NewSta 150 gives Fraction 0.25.
        For X = 1 To TotRch
            If DnsRn(X) = X - 1 Then
                BranchLen = BranchLen + ChRlc(X)
            Else
                BranchLen = ChRlc(X)
            End If
        Next
        Fraction = BranchLen
        Fraction = NewSta / Fraction

        RGeometry.GetPointAtFractionLength(Fraction, Point, Tangent)

        ' A vertical tangent would divide by zero, so X is nudged to 0.001.
        If Tangent.X = 0 Then Tangent.X = 0.001
        SecSlope = Tangent.Y / Tangent.X
        ' For a horizontal tangent the perpendicular is vertical, so the tangent becomes (0,1).
        ' SecInvSlope is set to +1 or -1 depending on whether the tangent pointed along -X.
        ' Tangent (1,0) gives X2 = Point.X and Y2 = Point.Y - SecLen scaled.
        If SecSlope = 0 Then
            If Tangent.X = -1 Then
                SecInvSlope = 1
                Tangent.Y = 1
                Tangent.X = 0
            Else
                SecInvSlope = -1
                Tangent.Y = 1
                Tangent.X = 0
            End If
        Else
            ' For tangent (a,b) this is -a/b. The offsets below then reduce to (b,-a) times
            ' SecLen, a vector perpendicular to (a,b).
            SecInvSlope = -1 / SecSlope
        End If

        ' Add Section shapes
        X2 = Point.X - Tangent.X / SecInvSlope * SecLen * (Canvas1.Width) / (xMax - xMin)
        Y2 = Point.Y + Tangent.Y * SecInvSlope * SecLen * (Canvas1.Height) / (yMax - yMin)
        ' X1,Y1 mirror X2,Y2 through the point. Canvas size divided by world extent converts
        ' SecLen from world units to canvas units.
        X1 = Point.X + Tangent.X / SecInvSlope * SecLen * (Canvas1.Width) / (xMax - xMin)
        Y1 = Point.Y - Tangent.Y * SecInvSlope * SecLen * (Canvas1.Height) / (yMax - yMin)
        'Add Section Line Character

        Select Case SectionType(i)
            ' Channels put the marker SecCirRad beyond the X2,Y2 end, and structures put it beyond
            ' the X1,Y1 end. Any other type leaves X3 and Y3 as they were.
            Case "Channel"
                X3 = Point.X - Tangent.X / SecInvSlope * (SecLen + SecCirRad) * (Canvas1.Width) / (xMax - xMin)
                Y3 = Point.Y + Tangent.Y * SecInvSlope * (SecLen + SecCirRad) * (Canvas1.Height) / (yMax - yMin)
            Case "Bridge", "Culvert", "Weir"
                X3 = Point.X + Tangent.X / SecInvSlope * (SecLen + SecCirRad) * (Canvas1.Width) / (xMax - xMin)
                Y3 = Point.Y - Tangent.Y * SecInvSlope * (SecLen + SecCirRad) * (Canvas1.Height) / (yMax - yMin)
        End Select

        ' The canvas points go back to world coordinates through XWorld and YWorld. The X2 end is
        ' stored in ST, the centre in SCL, the X1 end in SB and the marker in SC.
        XcrdST(i) = XWorld(X2)
        YcrdST(i) = YWorld(Y2)
        XcrdSCL(i) = XWorld(Point.X)
        YcrdSCL(i) = YWorld(Point.Y)
        XcrdSB(i) = XWorld(X1)
        YcrdSB(i) = YWorld(Y1)
        XcrdSC(i) = XWorld(X3)
        YcrdSC(i) = YWorld(Y3)

    End Sub
    ''' <summary>
    ''' Places the section exactly as SetSectionsRASGIS does, then updates the station, the reach
    ''' lengths and the plan.
    ''' </summary>
    Private Sub SetSectionAutomatically(ByVal NewSta As Single)

        Dim i As Integer
        Dim BranchLen As Single
        Dim Point As System.Windows.Point
        Dim Tangent As System.Windows.Point
        Dim Fraction As Double
        Dim SecSlope As Single
        Dim SecInvSlope As Single

        i = SecNo
        BranchLen = 0
        For X = 1 To TotRch
            If DnsRn(X) = X - 1 Then
                BranchLen = BranchLen + ChRlc(X)
            Else
                BranchLen = ChRlc(X)
            End If
        Next
        Fraction = BranchLen
        Fraction = NewSta / Fraction

        RGeometry.GetPointAtFractionLength(Fraction, Point, Tangent)
        'Set section perpnidicular with the alignment
        If Tangent.X = 0 Then Tangent.X = 0.001
        SecSlope = Tangent.Y / Tangent.X
        If SecSlope = 0 Then
            If Tangent.X = -1 Then
                SecInvSlope = 1
                Tangent.Y = 1
                Tangent.X = 0
            Else
                SecInvSlope = -1
                Tangent.Y = 1
                Tangent.X = 0
            End If
        Else
            SecInvSlope = -1 / SecSlope
        End If

        ' Add Section shapes
        X2 = Point.X - Tangent.X / SecInvSlope * SecLen * (Canvas1.Width) / (xMax - xMin)
        Y2 = Point.Y + Tangent.Y * SecInvSlope * SecLen * (Canvas1.Height) / (yMax - yMin)
        X1 = Point.X + Tangent.X / SecInvSlope * SecLen * (Canvas1.Width) / (xMax - xMin)
        Y1 = Point.Y - Tangent.Y * SecInvSlope * SecLen * (Canvas1.Height) / (yMax - yMin)
        'Add Section Line Character
        Select Case SectionType(i)
            Case "Channel"
                X3 = Point.X - Tangent.X / SecInvSlope * (SecLen + SecCirRad) * (Canvas1.Width) / (xMax - xMin)
                Y3 = Point.Y + Tangent.Y * SecInvSlope * (SecLen + SecCirRad) * (Canvas1.Height) / (yMax - yMin)
            Case "Bridge", "Culvert", "Weir"
                X3 = Point.X + Tangent.X / SecInvSlope * (SecLen + SecCirRad) * (Canvas1.Width) / (xMax - xMin)
                Y3 = Point.Y - Tangent.Y * SecInvSlope * (SecLen + SecCirRad) * (Canvas1.Height) / (yMax - yMin)
        End Select

        ' Add Section shapes
        XcrdST(i) = XWorld(X2)
        YcrdST(i) = YWorld(Y2)
        XcrdSCL(i) = XWorld(Point.X)
        YcrdSCL(i) = YWorld(Point.Y)
        XcrdSB(i) = XWorld(X1)
        YcrdSB(i) = YWorld(Y1)
        XcrdSC(i) = XWorld(X3)
        YcrdSC(i) = YWorld(Y3)

        RiverSta(i) = NewSta

        ' Reach lengths are filled in only while RlCh(i) is zero. Lengths already set are kept.
        If RlCh(i) = 0 Then
            'Set the new reach length
            'If the section is a structure
            If SectionType(i) = "Bridge" Or SectionType(i) = "Culvert" Or SectionType(i) = "Weir" Then
                ' For a structure the length runs from the previous station to the structure's
                ' upstream face. NewSta 500, BrWid 20 and a previous station of 450 give 40,
                ' raised to MinReachLen if smaller. Both overbank lengths copy it.
                RlCh(i) = NewSta - BrWid(i) * 0.5 - RiverSta(i - 1)
                If RlCh(i) < MinReachLen Then RlCh(i) = MinReachLen
                RlLOB(i) = RlCh(i)
                RlROB(i) = RlCh(i)

            Else
                ' For other sections, half the previous section's width is taken off the station
                ' gap.
                RlCh(i) = (RiverSta(i) - RiverSta(i - 1) - 0.5 * BrWid(i - 1))
                RlLOB(i) = RlCh(i)
                RlROB(i) = RlCh(i)
            End If
            ' When a later section exists, its lengths are recomputed from the new station gap,
            ' minus half of each section's width.
            If TotSec > i Then
                RlCh(i + 1) = RiverSta(i + 1) - RiverSta(i) - BrWid(i) * 0.5 - BrWid(i + 1) * 0.5
                RlLOB(i + 1) = RlCh(i + 1)
                RlROB(i + 1) = RlCh(i + 1)
            End If
        End If

        RefreshPlan()

    End Sub
    ''' <summary>
    ''' ImportType must be set before OpenImportDialog. The project is then marked unsaved and its
    ''' results stale.
    ''' </summary>
    Private Sub MenuImportRASGIS_Click(sender As Object, e As RoutedEventArgs) Handles MenuImportRASGIS.Click

        ImportType = "RASGIS"
        OpenImportDialog()
        Call Initialize()
        INeedSaved = True

        ResultsAreCurrent = False

    End Sub
    Private Sub MenuConvertToBackgrnd_Click(sender As Object, e As RoutedEventArgs) Handles MenuConvertToBackgrnd.Click

        Dim ReturnVal As Object
        Dim ReturnVal2 As Object
        Dim xMaxMap As Double
        Dim xMinMap As Double
        Dim yMaxMap As Double
        Dim yMinMap As Double

        ' Confirmation is asked only when reaches exist; choosing No leaves everything unchanged.
        If TotRch > 0 Then
            Msg = "This will start a new project."
            Msg = Msg + Chr(13) + Chr(13) + "Would you like to continue?"
            ReturnVal2 = MessageBox.Show(Msg, "Convert Canvas to a Background Image", MessageBoxButton.YesNo)
            Select Case ReturnVal2
                Case vbNo
                    Exit Sub
            End Select
        End If

        ' The canvas is captured at its on-screen pixel size at 96 DPI.
        Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CInt(Canvas1.ActualWidth), CInt(Canvas1.ActualHeight), 96, 96, PixelFormats.Pbgra32)

        Dim ibtemp As ImageBrush = New ImageBrush
        'Render Canvas to a Pic and extract the source
        Try
            ' If rendering fails, the exception text is shown and the method returns before
            ' NewProject runs.
            rtb.Render(Canvas1)
            ibtemp.ImageSource = rtb
            ibtemp.Stretch = Stretch.UniformToFill
            ibtemp.AlignmentX = AlignmentX.Left
            ibtemp.AlignmentY = AlignmentY.Bottom
        Catch ex As Exception
            ReturnVal = MessageBox.Show(ex.ToString, "Converting Background Image", MessageBoxButton.OK)
            Exit Sub
        End Try

        'Save previous section locations
        'Save map coord
        xMaxMap = xMax
        ' The extents are copied before NewProject so the captured image can be mapped back to the
        ' area it showed.
        xMinMap = xMin
        yMaxMap = yMax
        yMinMap = yMin

        Call NewProject()

        'Add Background from the canvas1
        ib = ibtemp
        BackMapOn = True
        DXFBackOn = False
        XMLBackOn = False
        'Assign the map extens to the orignal extents
        MapxMax = xMaxMap
        MapxMin = xMinMap
        MapyMax = yMaxMap
        MapyMin = yMinMap
        'add to canvas
        Canvas1.Background = ib

        'Zoom to extent
        Call DrawingExtents()
        Call RefreshPlan()

        ' A second brush shares the same image for CanvasPl, with its extents set to the map
        ' extents.
        ibp.ImageSource = ib.ImageSource
        ibp.Stretch = Stretch.UniformToFill
        ibp.AlignmentX = AlignmentX.Left
        ibp.AlignmentY = AlignmentY.Bottom


        CanvasPl.Background = ibp
        xMaxP = MapxMax
        xMinP = MapxMin
        yMinP = MapyMin
        yMaxP = MapyMax

        StatusBarBGImageName.Text = "Background Image from Canvas"
        Msg = "Conversion Successful!"
        ReturnVal = MessageBox.Show(Msg, "Convert Background Map")

    End Sub
    Private Sub MenuIneffLB_Click(sender As Object, e As RoutedEventArgs) Handles MenuIneffLB.Click

        ' Each ineffective-flow item sets or clears the bank flag for section SecNo. It then calls
        ' AddIneffL or AddIneffR to apply the change.
        InEffLB(SecNo) = True
        AddIneffL()

    End Sub
    Private Sub MenuIneffLUb_Click(sender As Object, e As RoutedEventArgs) Handles MenuIneffLUb.Click

        InEffLB(SecNo) = False
        AddIneffL()

    End Sub
    Private Sub MenuIneffRB_Click(sender As Object, e As RoutedEventArgs) Handles MenuIneffRB.Click

        InEffRB(SecNo) = True
        AddIneffR()

    End Sub
    Private Sub MenuIneffRUb_Click(sender As Object, e As RoutedEventArgs) Handles MenuIneffRUb.Click

        InEffRB(SecNo) = False
        AddIneffR()

    End Sub
End Class
