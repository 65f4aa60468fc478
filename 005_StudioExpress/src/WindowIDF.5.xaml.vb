Partial Public Class WindowIDF
    Inherits System.Windows.Window

End Class
