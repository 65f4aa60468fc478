' Builds the shading brushes for a chamber body and its end caps from a model number, storing them
' in fields shared with the rest of the window. One Select Case picks a color family; fixed
' gradient offsets then turn those colors into a cylinder-like vertical gradient and a radial
' end-cap gradient. Both brushes are frozen once built, so every call replaces them with new
' objects rather than editing them.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports C1.WPF.C1Chart
Imports VeldaTix.MainMod
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.Animation

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Model values that match no case leave the stops at their default colors and the border and
    ''' section brushes as fresh empty SolidColorBrush objects.
    ''' </summary>
    Private Sub GetChamberBrush(model As Integer)

        ' New instances are needed on every call because the brushes from the previous call are
        ' frozen and cannot be changed.
        ChamberBrush = New LinearGradientBrush()
        EndCapBrush = New RadialGradientBrush()
        ChDarkColor1 = New GradientStop()
        ChLightColor1 = New GradientStop()
        ChLightColor2 = New GradientStop()
        ChDarkColor2 = New GradientStop()
        ECDarkColor = New GradientStop()
        ECLightColor = New GradientStop()
        BdrColor = New SolidColorBrush()
        CapBdrColor = New SolidColorBrush()
        SectionFill = New SolidColorBrush()

        ' A gradient from (0,0) to (0,1) runs top to bottom, so the shading varies across the
        ' chamber's height.
        ChamberBrush.StartPoint = New Point(0, 0)
        ChamberBrush.EndPoint = New Point(0, 1)
        ' Putting both the origin and the center at the middle makes the end-cap gradient radiate
        ' evenly outward.
        EndCapBrush.GradientOrigin = New Point(0.5, 0.5)
        EndCapBrush.Center = New Point(0.5, 0.5)

        ' Several cases repeat the slate-gray scheme. Only their grouping of model numbers
        ' differs.
        Select Case model

            Case -1, 0
                ChDarkColor1.Color = Colors.DarkSlateGray
                ChLightColor1.Color = Colors.LightSlateGray
                ChLightColor2.Color = Colors.LightSlateGray
                ChDarkColor2.Color = Colors.DarkSlateGray
                BdrColor = Brushes.DarkSlateGray
                CapBdrColor = BdrColor
                SectionFill = Brushes.LightSlateGray

            Case 22
                ChDarkColor1.Color = Colors.DarkSlateGray
                ChLightColor1.Color = Colors.LightSlateGray
                ChLightColor2.Color = Colors.LightSlateGray
                ChDarkColor2.Color = Colors.DarkSlateGray

                BdrColor = Brushes.DarkSlateGray
                CapBdrColor = BdrColor
                SectionFill = Brushes.LightSlateGray

            Case 1 To 5, 34, 35
                ChDarkColor1.Color = Colors.DodgerBlue
                ChLightColor1.Color = Colors.SkyBlue
                ChLightColor2.Color = Colors.SkyBlue
                ChDarkColor2.Color = Colors.DodgerBlue

                BdrColor = Brushes.DodgerBlue
                CapBdrColor = BdrColor
                SectionFill = Brushes.SkyBlue

            Case 6, 7
                ChDarkColor1.Color = Colors.DarkSlateGray
                ChLightColor1.Color = Colors.LightSlateGray
                ChLightColor2.Color = Colors.LightSlateGray
                ChDarkColor2.Color = Colors.DarkSlateGray

                BdrColor = Brushes.DarkSlateGray
                CapBdrColor = BdrColor
                SectionFill = Brushes.LightSlateGray

            Case 8 To 13, 36, 37
                ChDarkColor1.Color = Colors.Goldenrod
                ChLightColor1.Color = Colors.Gold
                ChLightColor2.Color = Colors.Gold
                ChDarkColor2.Color = Colors.Goldenrod

                BdrColor = Brushes.DarkGoldenrod
                CapBdrColor = BdrColor
                SectionFill = Brushes.Gold

            Case 14 To 17
                ChDarkColor1.Color = Colors.Green
                ChLightColor1.Color = Colors.LightGreen
                ChLightColor2.Color = Colors.LightGreen
                ChDarkColor2.Color = Colors.Green

                BdrColor = Brushes.Green
                CapBdrColor = BdrColor
                SectionFill = Brushes.LightGreen

            ' These models share the gray body but get a goldenrod cap border, matched by the gold
            ' end caps chosen below.
            Case 18, 19
                ChDarkColor1.Color = Colors.DarkSlateGray
                ChLightColor1.Color = Colors.LightSlateGray
                ChLightColor2.Color = Colors.LightSlateGray
                ChDarkColor2.Color = Colors.DarkSlateGray

                BdrColor = Brushes.DarkSlateGray
                CapBdrColor = Brushes.Goldenrod
                SectionFill = Brushes.LightSlateGray

            Case 20, 21
                ChDarkColor1.Color = Color.FromRgb(244, 122, 32)
                ChLightColor1.Color = Color.FromRgb(249, 160, 27)
                ChLightColor2.Color = Color.FromRgb(249, 160, 27)
                ChDarkColor2.Color = Color.FromRgb(244, 122, 32)

                BdrColor = Brushes.SaddleBrown
                CapBdrColor = BdrColor
                SectionFill = Brushes.DarkOrange

            ' All four stops share one color here, so the chamber is drawn flat with no shading.
            Case 23 To 33
                ChDarkColor1.Color = Colors.LightSlateGray
                ChLightColor1.Color = Colors.LightSlateGray
                ChLightColor2.Color = Colors.LightSlateGray
                ChDarkColor2.Color = Colors.LightSlateGray

                BdrColor = Brushes.DarkSlateGray
                CapBdrColor = BdrColor
                SectionFill = Brushes.LightSlateGray

        End Select

        ' ChamberColor is only updated in place and never created here, so it must already hold a
        ' brush before this runs.
        ChamberColor.Color = ChDarkColor1.Color

        ' Dark stops at both edges and a light band from 0.45 to 0.55 give a highlight across the
        ' middle. For example, at offset 0.225 the color is halfway between the dark and light
        ' colors.
        ChDarkColor1.Offset = 0
        ChLightColor1.Offset = 0.45
        ChLightColor2.Offset = 0.55
        ChDarkColor2.Offset = 1

        ChamberBrush.GradientStops.Add(ChDarkColor1)
        ChamberBrush.GradientStops.Add(ChLightColor1)
        ChamberBrush.GradientStops.Add(ChLightColor2)
        ChamberBrush.GradientStops.Add(ChDarkColor2)

        ' Freezing makes the brush read-only, so it can be shared and rendered cheaply. Any later
        ' change requires a new brush.
        ChamberBrush.Freeze()

        ' Only models 18 and 19 give the end cap its own gold colors. Every other model reuses the
        ' chamber's first dark and light colors.
        Select Case model
            Case 18, 19
                ECDarkColor.Color = Colors.Goldenrod
                ECLightColor.Color = Colors.Gold

                ' WPF orders stops by offset, so the light color fills the center out to radius
                ' 0.1 and then fades to dark at the rim.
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

        ' The end-cap brush is frozen for the same reason as the chamber brush.
        EndCapBrush.Freeze()

    End Sub

End Class
