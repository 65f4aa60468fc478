Imports C1.WPF
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow

    Inherits System.Windows.Window

    ''' <summary>
    ''' WithEvents lets any part of this partial class handle these controls' events through Handles
    ''' clauses, and replacing a field reconnects those handlers.
    ''' </summary>
    Friend WithEvents MenuCopytoUser As System.Windows.Controls.MenuItem

    Friend WithEvents GridTrial As System.Windows.Controls.Grid

    ''' <summary>
    ''' Grid control from the imported C1.WPF.FlexGrid library.
    ''' </summary>
    Friend WithEvents ExpTrialGrid As C1.WPF.FlexGrid.C1FlexGrid

    Friend WithEvents MenuExportTrialGrid As System.Windows.Controls.MenuItem

    Friend WithEvents MenuSavePondPlPr As System.Windows.Controls.MenuItem

End Class
