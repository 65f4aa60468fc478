' Appends a closed arrowhead to the shared path string sData, with its tip at the down point and
' pointing away from the up point. The direction is found with Atan plus quadrant corrections,
' then two barb points are placed 5 units back from the tip at ±45 degrees.
Imports System.Windows.Shapes
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Windows.Media.Effects
Imports System.Globalization

Partial Public Class ReportViewer
    Inherits System.Windows.Window

    Private Sub DrawLineArrow(ByVal DnXcrd As Single, ByVal UpXcrd As Single, ByVal DnYcrd As Single, ByVal UpYcrd As Single)
        ' Length of the arrowtips
        Dim ArrowAng As New Single

        ArrowAng = 5
        ' Computes vector of line
        Dim dX As Single
        Dim dY As Single

        ' dX and dY point from the up point toward the down point, so BaseAng is the arrow's
        ' heading.
        dX = DnXcrd - UpXcrd
        dY = DnYcrd - UpYcrd
        ' Computes the angles
        Dim BaseAng As Double
        Dim FirstAng As Double
        Dim SecnAng As Double

        If dX <> 0 Then
            BaseAng = Math.Atan(dY / dX)
            ' Atan only returns -π/2 to π/2, so leftward vectors need π added: dX=-1, dY=0 gives
            ' 0+π.
            If dX < 0 Then
                ' Corrects angle over horizontal axis
                BaseAng = BaseAng + Math.PI
            End If
        Else
            ' Corrects angle over vertical axis
            If dY < 0 Then
                ' A vertical line would divide by zero in Atan, so the angle is set directly;
                ' equal points land here and get π/2.
                BaseAng = (3 * Math.PI) / 2
            Else
                BaseAng = Math.PI / 2
            End If
        End If

        If BaseAng < 0 Then
            ' Corrects for negative angle
            BaseAng = BaseAng + (2 * Math.PI)
        End If

        ' Half-angle (0.785 rad = 45 degree) of arrowtips
        FirstAng = BaseAng + 0.7853981633974483
        SecnAng = BaseAng - 0.7853981633974483
        ' Calculates tip of arrows
        Dim FirstY As Single
        Dim SecnY As Single
        Dim FirstX As Single
        Dim SecnX As Single

        ' With up (0,0) and down (10,0), BaseAng is 0 and the barbs fall at about (6.46,-3.54) and
        ' (6.46,3.54), behind the tip.
        FirstY = DnYcrd - (ArrowAng * (Math.Sin(FirstAng)))
        SecnY = DnYcrd - (ArrowAng * (Math.Sin(SecnAng)))
        FirstX = DnXcrd - (ArrowAng * (Math.Cos(FirstAng)))
        SecnX = DnXcrd - (ArrowAng * (Math.Cos(SecnAng)))
        ' Draws arrowtips
        ' make an arrow head
        sData = sData & " M " & FirstX.ToString(CultureInfo.InvariantCulture) & "," & FirstY.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & DnXcrd.ToString(CultureInfo.InvariantCulture) & "," & DnYcrd.ToString(CultureInfo.InvariantCulture)
        sData = sData & " L " & SecnX.ToString(CultureInfo.InvariantCulture) & "," & SecnY.ToString(CultureInfo.InvariantCulture) & " Z"
    End Sub
End Class
