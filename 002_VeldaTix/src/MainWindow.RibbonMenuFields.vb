' Declares the main window's ribbon controls as WithEvents fields, so methods with Handles clauses
' can bind to their events.
Imports System.Windows.Controls
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Ribbon Menu"

    ''' <summary>
    ''' Assigning a control to a WithEvents field moves its Handles-bound handlers from the old
    ''' control to the new one.
    ''' </summary>
    Friend WithEvents btnMalcom As RibbonButton
    Friend WithEvents SnaptoGridCheck As RibbonCheckBox
    Friend WithEvents RainTab As RibbonTab
    Friend WithEvents btnRainMaps As RibbonButton
    Friend WithEvents btnOpenRain As RibbonMenuButton
    Friend WithEvents MenuOpenPrecip As RibbonMenuItem

#End Region

End Class
