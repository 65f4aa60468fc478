Imports System.Data.OleDb
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class WindowIDF
    Inherits System.Windows.Window


#Region "Declarations"

#End Region


End Class
