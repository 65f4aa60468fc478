Imports C1.WPF
Imports C1.WPF.C1Chart
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    '************************************************
    'Page 1
    'region Step 1 - Estimating Storage - subs and functions
    ''Drawing Estimate Storage derived from Existing Embankments
    'endregion

    'Page 2
    'region Step 2 - Pond Definition and Structural Storage
    'local variable arrays for chart series

    'Step 3 Graphic HGL Variables

    'Step 3 Riser with Embankment Diagram 'region

    'Color Declarations for Structure Layout

    'Drawing Variables for Pond
    'Variables that are dimensioned outside the routines (Class Level)

    'Data Variables

    'Drawing Variables

    'endregion

    '************************************************

End Class
