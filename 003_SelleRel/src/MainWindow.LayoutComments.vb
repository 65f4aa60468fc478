Imports System.Windows

Imports C1.WPF
Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid


Partial Public Class MainWindow
    Inherits Window


    'App Menu

    'Tabcontrol contextual ribbon tabs

    'TabControl for culv and channel projects

    'Radio buttons to select profile, section, plan, rating curve, scour or apron plot

    'Culvert Tab

End Class
