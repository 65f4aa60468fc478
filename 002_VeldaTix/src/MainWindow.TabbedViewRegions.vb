Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF
Imports C1.C1Excel
Imports C1.WPF.C1Chart
Imports C1.WPF.Excel
Imports C1.WPF.FlexGrid
Imports C1.WPF.Pdf
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits Window


#Region "Tabbed Views events"


#Region "Tc and Lag calc for SCS unit hydrogr"

#End Region


#Region "tabRat"

#End Region 'tabRating

#Region "tabManual"

#End Region

#Region "tabreach"

#End Region


#Region "Tab Junction"

#End Region 'tabJunction

#Region "tab Route"

#End Region ' tabRoute


#End Region 'Tabbed views

End Class
