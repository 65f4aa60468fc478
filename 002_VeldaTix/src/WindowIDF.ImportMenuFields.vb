Partial Public Class WindowIDF
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses on these fields receive the menu items' events,
    ''' even after a field is reassigned.
    ''' </summary>
    Friend WithEvents MenuImportNOAAIdf As System.Windows.Controls.MenuItem
    Friend WithEvents MenuImportBODIdf As System.Windows.Controls.MenuItem
    Friend WithEvents MenuImportNOAAPrecip As System.Windows.Controls.MenuItem

End Class
