' Holds the main window's Friend WithEvents fields for its ribbon menu items, ribbon groups, check
' boxes, text, combo box and buttons. Because each field is WithEvents, any Handles clause naming
' it is rewired whenever the field is assigned. These fields hold nothing until assigned.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input.KeyEventArgs
Imports System.Windows.Shapes
Imports System.Deployment
Imports System.Math
Imports Microsoft.Win32

Imports C1.WPF.Chart
Imports C1.WPF.Chart.Interaction
Imports C1.WPF.FlexChart.Extended

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Elements"

    '************************* Elements for Menus/Icons and Dialogues *************************	
    Friend WithEvents MenuOpenIDF As Microsoft.Windows.Controls.Ribbon.RibbonMenuItem
    Friend WithEvents MenuOpenCDS As Microsoft.Windows.Controls.Ribbon.RibbonMenuItem
    Friend WithEvents RTNPGroup As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    ''' <summary>
    ''' The RTNChkBox fields use the suffixes 1, 2, 3, 5, 10, 25, 50 and 100 only, so a further
    ''' value needs its own field here.
    ''' </summary>
    Friend WithEvents RTNChkBox1 As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents RTNChkBox2 As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents RTNChkBox3 As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents RTNChkBox5 As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents RTNChkBox10 As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents RTNChkBox25 As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents RTNChkBox50 As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents RTNChkBox100 As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents DesStormGroup As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents DesStormName As Microsoft.Windows.Controls.Ribbon.RibbonTwoLineText
    ''' <summary>
    ''' DesStormCombo is a standard WPF ComboBox, not a ribbon control, so it raises the ordinary
    ''' ComboBox events.
    ''' </summary>
    Friend WithEvents DesStormCombo As System.Windows.Controls.ComboBox
    Friend WithEvents RainGroup As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents CustLableBut As System.Windows.Controls.Button
    Friend WithEvents ButOk As System.Windows.Controls.Button

#End Region


End Class
