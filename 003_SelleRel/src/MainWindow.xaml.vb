' Partial WPF Window class whose shown part only declares per-window state, with every field
' starting at zero, Nothing or False until set.
Option Explicit On
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Media.TextFormatting
Imports System.Windows.Media.Animation
Imports System.Math
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Dim inside a class makes each field Private, visible only within MainWindow's partial parts.
    ''' </summary>
    Dim LastRow As Integer
    Dim TotalX, TotalY As Single
    Dim CenterXx As Single
    Dim CenterYy As Single
    Dim result As HitTestResult
    Dim StartX, StartY As Double
    Dim MaxX, MaxY, MinX, MinY As Single
    Dim DeltaX, DeltaY As Double
    Dim OrigxMin, OrigxMax, OrigyMin, OrigyMax As Double
    Dim ScourPlanView As Boolean
    Dim ScourApronWUp, ScourApronWd As Single
End Class
