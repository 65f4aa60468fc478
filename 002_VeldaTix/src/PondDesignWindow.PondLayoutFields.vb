Option Strict Off
Imports System.Windows
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports Microsoft.Win32

Partial Public Class PondDesignWindow
    Inherits Window

    '''<summary>
    '''PondLayoutRadBut control.
    '''</summary>
    Friend WithEvents PondLayoutRadBut As Global.System.Windows.Controls.RadioButton

    '''<summary>
    '''MenuInsertContours control.
    '''</summary>
    Friend WithEvents MenuInsertContours As Global.System.Windows.Controls.MenuItem

    '''<summary>
    '''MenuDeleteContours control.
    '''</summary>
    Friend WithEvents MenuDeleteContours As Global.System.Windows.Controls.MenuItem

    '''<summary>
    '''MenuPasteContours control.
    '''</summary>
    Friend WithEvents MenuPasteContours As Global.System.Windows.Controls.MenuItem

    '''<summary>
    '''GridSch control.
    '''</summary>
    Friend WithEvents GridSch As Global.System.Windows.Controls.Grid

    '''<summary>
    '''CanvasSch control.
    '''</summary>
    Friend WithEvents CanvasSch As Global.System.Windows.Controls.Canvas

    '''<summary>
    '''MenuSavePondPlan control.
    '''</summary>
    Friend WithEvents MenuSavePondPlan As Global.System.Windows.Controls.MenuItem

End Class
