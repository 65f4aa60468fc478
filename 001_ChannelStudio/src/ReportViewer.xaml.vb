' Builds and shows a Channel Studio report in a window sized to the screen. On load, flags on
' Report choose which Build routines run and which paper-size and orientation toggles appear.
' Every layout pass then hands the shared FixedDocument MyReport to documentViewer1.
Option Explicit On
Option Strict On

Imports Microsoft.Win32

Imports System.IO
Imports System.Windows.Ink
Imports System.Windows.Shapes
Imports System.Windows.Markup
Imports System.Xaml
Imports System.Windows.Xps.Serialization
Imports System.Windows.Xps
Imports System.Windows.Documents

Imports System.Windows.Annotations
Imports System.Windows.Annotations.Storage
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class ReportViewer
    Inherits Window

    Dim sData As String
    ''' <summary>
    ''' MyReport is the one document the viewer displays, and all four margins start at 48.
    ''' </summary>
    Dim MyReport As New FixedDocument, MarginL As Integer = 48, MarginR As Integer = 48, MarginT As Integer = 48,
        MarginB As Integer = 48
    Dim gs As Single = 24
    Dim gridLines As New Shapes.Path
    Dim cfl(3) As String
    Dim Dx As Double, Dy As Double

    Dim CanvasCh As New Canvas
    Dim xMaxS As Double, xMinS As Double, yMaxS As Double, yMinS As Double
    Dim Scy, Scx As Single
    Dim BeginX As Integer, XTicks As Integer

    Dim IneffFlow As Boolean

    Dim PageNo As Integer
    Dim PageTitle() As String
    Const HeavyCheckMark As Char = ChrW(10004)

    Friend WithEvents ReportViewer As ReportViewer

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim ScreenHeight As Double = System.Windows.SystemParameters.WorkArea.Height
        Dim ScreenWidth As Double = System.Windows.SystemParameters.WorkArea.Width
        '------------------------------------------------------
        Height = ScreenHeight * 0.8
        ' The width is the height times an 8.5 by 11 page ratio, widened by 25 percent; a work
        ' area 1000 high gives Height 800 and Width about 772.7.
        Width = Height * 8.5 * 1.25 / 11
        ' The window is centred across the work area and placed at 40 percent of the spare height,
        ' so it sits slightly above centre.
        Left = (ScreenWidth - Width) * 0.5
        Top = (ScreenHeight - Height) * 0.4
        ' These clamps keep the window on screen when it is larger than the work area and the
        ' offset comes out negative.
        If Top < 0 Then Top = 5
        If Left < 0 Then Left = 5

    End Sub
    Private Sub ReportViewer_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Title = "Channel Studio Report Viewer"

        BtnPortrait.Visibility = Visibility.Collapsed
        BtnLandscape.Visibility = Visibility.Collapsed

        If Report.Tabloid Then
            BtnLetter.IsChecked = False
            BtnTabloid.IsChecked = True
        Else
            BtnLetter.IsChecked = True
            BtnTabloid.IsChecked = False
        End If

        ' In metric mode the toggles name the paper sizes instead of showing inch dimensions.
        If GoMetric Then
            BtnLetter.Content = "Letter"
            BtnTabloid.Content = "Tabloid"
        Else
            BtnLetter.Content = "8.5 x 11"
            BtnTabloid.Content = "11 x 17"

        End If
        ' The paper-size row starts collapsed and is given 34 units only for the sections, profile
        ' or 3D, and plan or model views.
        PaperSize.Height = New GridLength(0)
        With Report
            ' Only the first true flag in this ElseIf chain is used. A standard report adds each
            ' bridge, culvert and weir report once, and only if some section of that type exists;
            ' Exit For stops repeat builds.
            If .Standard Then
                BuildStandardReport()
                For X = 1 To TotSec
                    If SectionType(X) = "Bridge" Then
                        BuildBridgeReport()
                        Exit For
                    End If
                Next
                For X = 1 To TotSec
                    If SectionType(X) = "Culvert" Then
                        BuildCulvertReport()
                        Exit For
                    End If
                Next
                For X = 1 To TotSec
                    If SectionType(X) = "Weir" Then
                        BuildWeirReport()
                        Exit For
                    End If
                Next
            ElseIf .Bridge Then
                BuildBridgeReport()
            ElseIf .Culvert Then
                BuildCulvertReport()
            ElseIf .Weir Then
                BuildWeirReport()
            ElseIf .Sections Then
                PaperSize.Height = New GridLength(34)
                BuildSectionsReport()
            ElseIf (.ProfileView Or .View3D) Then
                PaperSize.Height = New GridLength(34)
                BuildProfile()
            ElseIf (.ModelView Or .PlanView) Then
                PaperSize.Height = New GridLength(34)
                ' Only the plan and model views show the orientation toggles, set from
                ' Report.Portrait.
                If .Portrait Then
                    BtnPortrait.IsChecked = True
                    BtnLandscape.IsChecked = False
                Else
                    BtnPortrait.IsChecked = False
                    BtnLandscape.IsChecked = True
                End If
                BtnPortrait.Visibility = Visibility.Visible
                BtnLandscape.Visibility = Visibility.Visible

                BuildPlanView()
            End If

        End With

    End Sub

    Private Sub ReportViewer_LayoutUpdated(sender As Object, e As EventArgs) Handles Me.LayoutUpdated
        ' The document is reassigned on every layout pass, so the viewer always shows the current
        ' MyReport.
        documentViewer1.Document = MyReport

    End Sub


End Class
