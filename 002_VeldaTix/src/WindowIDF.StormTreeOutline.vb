Imports System.Windows.Controls
Imports System.Windows.Interop
Imports System.IO.Path
Imports HydrologyLib
Imports NationalFlood

Partial Public Class WindowIDF
    Inherits System.Windows.Window

#Region "Wizard"

#End Region

#Region "Tree structure layout in Storms command"

    '[1] SCS STORMS
    'SCS storm names in tree structure

    '[2] IDF CURVES
    'IDF storm names in tree structure

    '[3] HUFF_1 STORMS

    '[3] HUFF_1 STORM NAME

    '[4] HUFF_2 STORMS

    '[5] HUFF_3 STORMS

    '[6] CUSTOM STORM
    Friend WithEvents Custom As TreeViewItem

#End Region

End Class
