Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window

    'SCS tab controls ------------------------------------------------------------
    ''' <summary>
    ''' WithEvents lets methods with a Handles clause on these fields receive their events.
    ''' Assigning another control to a field moves those handlers to it, and assigning Nothing
    ''' detaches them.
    ''' </summary>
    Friend WithEvents RadSCSPre As RadioButton
    Friend WithEvents RadSCSPost As RadioButton
    Friend WithEvents RadSCSNone As RadioButton
    Friend WithEvents ButLookUp As Button

    'rational tab controls ------------------------------------------------------------
    Friend WithEvents RadRatPre As RadioButton
    Friend WithEvents RadRatPost As RadioButton
    Friend WithEvents RadRatNone As RadioButton
    Friend WithEvents ButLookUpRat As Button

    'Malcom tab controls ------------------------------------------------------------
    Friend WithEvents TabMalcom As TabItem
    Friend WithEvents RadMalcomPre As RadioButton
    Friend WithEvents RadMalcomPost As RadioButton
    Friend WithEvents RadMalcomNone As RadioButton
    Friend WithEvents malcomhydno As Label
    Friend WithEvents malcomhydname As TextBox
    Friend WithEvents MalcomArLab As Label
    Friend WithEvents ButLookUpMalcom As Button
    Friend WithEvents MalcombutComp As Button
    Friend WithEvents malcomtcmethod As ComboBox
    Friend WithEvents malcomtc As TextBox
    Friend WithEvents malcombuttc As Button
    Friend WithEvents malcomcnum As TextBox
    Friend WithEvents ButLookUpMalcomcn As Button

End Class
