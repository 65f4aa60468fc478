' Declares per-instance fields of a WPF window class, namely two strings, four Double values, a
' hit-test result, five Single values and a hover flag. Nothing here assigns them, so each starts
' at its type's default: Nothing, zero or False.
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart

Partial Public Class PondDesignWindow
    Inherits Window

#Region "Declarations"

    Dim ChChartSubTitle As String
    Private OrigxMin As Double
    Private OrigxMax As Double
    Private OrigyMin As Double
    Private OrigyMax As Double
    Private result As HitTestResult
    Dim AddThis As Single
    Dim TotalX As Single
    Dim TotalY As Single
    Dim TotalYd As Single
    Dim CenterY As Single

    Private aData As String
    Private Hover As Boolean

#End Region


End Class
