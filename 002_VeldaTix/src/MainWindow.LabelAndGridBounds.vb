' Declares fields shared across the partial MainWindow class: label offsets and start points as
' Double, and grid bounds as Single.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes

Partial Public Class MainWindow
    Inherits System.Windows.Window

    'TEXT LABELS
    Dim OffsetLabX As Double
    Dim OffsetLabY As Double
    Dim StartX As Double
    Dim StartY As Double

    'GRID

    Dim xMax As Single
    ''' <summary>
    ''' These bounds are Single, so any arithmetic that mixes them with the Double label fields is
    ''' carried out in Double.
    ''' </summary>
    Dim xMin As Single
    Dim yMax As Single
    Dim yMin As Single

End Class
