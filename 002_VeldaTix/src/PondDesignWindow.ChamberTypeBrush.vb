' Builds the fills used to draw a storage chamber for one chamber model: a vertical four-stop
' gradient for the body, a radial gradient for the end caps, and solid brushes for the border, the
' cap border and the section fill. One Select Case picks a dark and light color pair for each
' group of models. Shared code after it then sets the stop offsets, adds the stops and freezes the
' body brush. A second Select Case gives SNAP models gold caps, while every other model reuses its
' body colors. Results are stored in fields of the window, not returned, so this must run again
' whenever the model changes.
Option Strict Off

Imports System.Windows
Imports System.Windows.Media
Imports HydroCalcs
Imports VeldaTix.Calcs.TR55
Imports C1.WPF.Core
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports C1.C1Excel

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' The Integer model is matched against ChamberTypes members, which Option Strict Off permits
    ''' without explicit casts.
    ''' </summary>
    Private Sub GetChamberBrush(model As Integer)
        ' Every brush and stop is created fresh on each call because the previous gradient brushes
        ' were frozen and could not be changed.
        ChamberBrush = New LinearGradientBrush()
        EndCapBrush = New RadialGradientBrush()
        ChDarkColor1 = New GradientStop()
        ChLightColor1 = New GradientStop()
        ChLightColor2 = New GradientStop()
        ChDarkColor2 = New GradientStop()
        ECDarkColor = New GradientStop()
        ECLightColor = New GradientStop()
        ' These three brushes are replaced by shared Brushes values in every matching branch. If
        ' no case matches, they and the stops keep their default colors.
        BdrColor = New SolidColorBrush()
        CapBdrColor = New SolidColorBrush()
        SectionFill = New SolidColorBrush()

        ' Relative coordinates from (0,0) to (0,1) run the gradient from top to bottom.
        ChamberBrush.StartPoint = New Point(0, 0)
        ChamberBrush.EndPoint = New Point(0, 1)

        ' Centering the origin makes cap shading spread evenly outward from the middle.
        EndCapBrush.GradientOrigin = New Point(0.5, 0.5)
        EndCapBrush.Center = New Point(0.5, 0.5)

        Select Case model
            Case ChamberTypes.NA
                ChDarkColor1.Color = Colors.DarkSlateGray
                ChLightColor1.Color = Colors.LightSlateGray
                ChLightColor2.Color = Colors.LightSlateGray
                ChDarkColor2.Color = Colors.DarkSlateGray
                BdrColor = Brushes.DarkSlateGray
                CapBdrColor = BdrColor
                SectionFill = Brushes.LightSlateGray
            Case ChamberTypes.ADS36,
                 ChamberTypes.ADS48,
                 ChamberTypes.ADS60,
                 ChamberTypes.ADSHS6,
                 ChamberTypes.ADSHS10,
                 ChamberTypes.StormX
                ChDarkColor1.Color = Colors.DarkSlateGray
                ChLightColor1.Color = Colors.LightSlateGray
                ChLightColor2.Color = Colors.LightSlateGray
                ChDarkColor2.Color = Colors.DarkSlateGray
                BdrColor = Brushes.DarkSlateGray
                CapBdrColor = BdrColor
                SectionFill = Brushes.LightSlateGray
            Case ChamberTypes.Cultec150
                ChDarkColor1.Color = Colors.DodgerBlue
                ChLightColor1.Color = Colors.SkyBlue
                ChLightColor2.Color = Colors.SkyBlue
                ChDarkColor2.Color = Colors.DodgerBlue
                BdrColor = Brushes.DodgerBlue
                CapBdrColor = BdrColor
                SectionFill = Brushes.SkyBlue
            Case ChamberTypes.CultecHD150, ChamberTypes.CultecHD1000
                ChDarkColor1.Color = Colors.DarkSlateGray
                ChLightColor1.Color = Colors.LightSlateGray
                ChLightColor2.Color = Colors.LightSlateGray
                ChDarkColor2.Color = Colors.DarkSlateGray
                BdrColor = Brushes.DarkSlateGray
                CapBdrColor = BdrColor
                SectionFill = Brushes.LightSlateGray
            Case ChamberTypes.Cultec280,
                ChamberTypes.Cultec330,
                ChamberTypes.Cultec360,
                ChamberTypes.Cultec400,
            ChamberTypes.Cultec722,
            ChamberTypes.Cultec902
                ChDarkColor1.Color = Colors.Goldenrod
                ChLightColor1.Color = Colors.Gold
                ChLightColor2.Color = Colors.Gold
                ChDarkColor2.Color = Colors.Goldenrod
                BdrColor = Brushes.DarkGoldenrod
                CapBdrColor = BdrColor
                SectionFill = Brushes.Gold
            Case ChamberTypes.DN,
                ChamberTypes.DR,
                ChamberTypes.DC,
                ChamberTypes.DL
                ChDarkColor1.Color = Colors.Green
                ChLightColor1.Color = Colors.LightGreen
                ChLightColor2.Color = Colors.LightGreen
                ChDarkColor2.Color = Colors.Green
                BdrColor = Brushes.Green
                CapBdrColor = BdrColor
                SectionFill = Brushes.LightGreen
            Case ChamberTypes.SNAP, ChamberTypes.SNAP_DCR
                ChDarkColor1.Color = Colors.DarkSlateGray
                ChLightColor1.Color = Colors.LightSlateGray
                ChLightColor2.Color = Colors.LightSlateGray
                ChDarkColor2.Color = Colors.DarkSlateGray
                BdrColor = Brushes.DarkSlateGray
                ' SNAP bodies stay gray but get a goldenrod cap border to match the gold end caps
                ' set below.
                CapBdrColor = Brushes.Goldenrod
                SectionFill = Brushes.LightSlateGray
            Case ChamberTypes.BioClean, ChamberTypes.GAC
                ' These models use custom orange RGB shades instead of named colors.
                ChDarkColor1.Color = Color.FromRgb(244, 122, 32)
                ChLightColor1.Color = Color.FromRgb(249, 160, 27)
                ChLightColor2.Color = Color.FromRgb(249, 160, 27)
                ChDarkColor2.Color = Color.FromRgb(244, 122, 32)
                BdrColor = Brushes.SaddleBrown
                CapBdrColor = BdrColor
                SectionFill = Brushes.DarkOrange
            Case ChamberTypes.Junction, ChamberTypes.JunctionP1, ChamberTypes.JunctionP2,
                ChamberTypes.JunctionP3, ChamberTypes.JunctionP4, ChamberTypes.JunctionP5,
                ChamberTypes.JunctionP6, ChamberTypes.JunctionP7, ChamberTypes.JunctionP8,
                ChamberTypes.JunctionP9, ChamberTypes.JunctionP10
                ' All four stops share one color, so junctions render as a flat fill despite the
                ' gradient.
                ChDarkColor1.Color = Colors.LightSlateGray
                ChLightColor1.Color = Colors.LightSlateGray
                ChLightColor2.Color = Colors.LightSlateGray
                ChDarkColor2.Color = Colors.LightSlateGray
                BdrColor = Brushes.DarkSlateGray
                CapBdrColor = BdrColor
                SectionFill = Brushes.LightSlateGray
        End Select

        ' ChamberColor is an existing brush, not created here, so only its color is updated to the
        ' dark shade.
        ChamberColor.Color = ChDarkColor1.Color
        ' Dark at both edges with a light band from 0.45 to 0.55 gives a rounded look. For
        ' example, at 0.2 the color is about 44% of the way from dark to light (0.2 / 0.45).
        ChDarkColor1.Offset = 0
        ChLightColor1.Offset = 0.45
        ChLightColor2.Offset = 0.55
        ChDarkColor2.Offset = 1
        ' Stops are added in ascending offset order.
        ChamberBrush.GradientStops.Add(ChDarkColor1)
        ChamberBrush.GradientStops.Add(ChLightColor1)
        ChamberBrush.GradientStops.Add(ChLightColor2)
        ChamberBrush.GradientStops.Add(ChDarkColor2)
        ' Freezing makes the brush immutable, so any later change to it would throw.
        ChamberBrush.Freeze()

        Select Case model
            Case ChamberTypes.SNAP, ChamberTypes.SNAP_DCR
                ECDarkColor.Color = Colors.Goldenrod
                ECLightColor.Color = Colors.Gold
                ' On the radial brush the light stop at 0.1 keeps the center solid light, fading
                ' to dark at the rim (offset 1).
                ECDarkColor.Offset = 1
                ECLightColor.Offset = 0.1
                EndCapBrush.GradientStops.Add(ECDarkColor)
                EndCapBrush.GradientStops.Add(ECLightColor)
            Case Else
                ECDarkColor.Color = ChDarkColor1.Color
                ECLightColor.Color = ChLightColor1.Color
                ECDarkColor.Offset = 1
                ECLightColor.Offset = 0.1
                EndCapBrush.GradientStops.Add(ECDarkColor)
                EndCapBrush.GradientStops.Add(ECLightColor)
        End Select
        ' The end-cap brush is frozen only after both branches have added their stops.
        EndCapBrush.Freeze()
    End Sub

End Class
