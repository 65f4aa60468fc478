' Adds eight Single fields to the window: 60-minute depths and A, B and Z coefficients, each kept
' for both 2-year and 100-year cases.
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.C1Chart
Imports C1.WPF
Imports System.Windows.Annotations
Imports System.Resources
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class WindowIDF
    Inherits System.Windows.Window


    Dim Depth2Yr60Min As Single
    Dim Depth100Yr60Min As Single

    ''' <summary>
    ''' The coefficients form two matching sets, one per return period.
    ''' </summary>
    Dim Year2CoeffA As Single
    Dim Year2CoeffB As Single
    Dim Year100CoeffA As Single
    Dim Year100CoeffB As Single
    Dim Year2CoeffZ As Single
    Dim Year100CoeffZ As Single


End Class
