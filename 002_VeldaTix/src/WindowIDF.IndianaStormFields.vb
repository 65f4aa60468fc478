Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports C1.WPF
Imports C1.WPF.FlexGrid

Partial Public Class WindowIDF
    Inherits System.Windows.Window

    ''' <summary>
    ''' Custom is the only TreeViewItem here with no TextBlock partner and no Index run of its own.
    ''' Because every field is WithEvents, assigning a different control to one moves any
    ''' Handles-clause handlers onto that control.
    ''' </summary>
    Friend WithEvents Custom As System.Windows.Controls.TreeViewItem
    ''' <summary>
    ''' Indianapolis, Evansville, FortWayne and SouthBend each pair a TreeViewItem with a TextBlock
    ''' field and are followed by their own Index run. Adding a leaf to an earlier group would clash
    ''' with the numbers that follow.
    ''' </summary>
    Friend WithEvents Indianapolis As System.Windows.Controls.TreeViewItem
    ''' <summary>
    ''' TreeHuffIndy is the TextBlock paired with Indianapolis; each later group repeats this
    ''' item-then-TextBlock order.
    ''' </summary>
    Friend WithEvents TreeHuffIndy As System.Windows.Controls.TextBlock
    ''' <summary>
    ''' Indianapolis's run covers Index31 through Index37, seven leaves.
    ''' </summary>
    Friend WithEvents Index31 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index32 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index33 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index34 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index35 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index36 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index37 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Evansville As System.Windows.Controls.TreeViewItem
    Friend WithEvents TreeHuffEvans As System.Windows.Controls.TextBlock
    ''' <summary>
    ''' Evansville's run picks up at Index38, one past the last Indianapolis number, and ends at
    ''' Index44.
    ''' </summary>
    Friend WithEvents Index38 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index39 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index40 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index41 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index42 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index43 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index44 As System.Windows.Controls.TreeViewItem
    Friend WithEvents FortWayne As System.Windows.Controls.TreeViewItem
    Friend WithEvents TreeHuffFtWayne As System.Windows.Controls.TextBlock
    ''' <summary>
    ''' FortWayne's run holds Index45 through Index51, again seven leaves.
    ''' </summary>
    Friend WithEvents Index45 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index46 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index47 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index48 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index49 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index50 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index51 As System.Windows.Controls.TreeViewItem
    Friend WithEvents SouthBend As System.Windows.Controls.TreeViewItem
    Friend WithEvents TreeHuffSBend As System.Windows.Controls.TextBlock
    ''' <summary>
    ''' SouthBend's run starts at Index52 and, as declared, stops at Index57, giving six leaves
    ''' rather than seven.
    ''' </summary>
    Friend WithEvents Index52 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index53 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index54 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index55 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index56 As System.Windows.Controls.TreeViewItem
    ''' <summary>
    ''' Index57 is the highest number in the sequence, so a leaf added after it would take Index58
    ''' without renumbering any earlier group.
    ''' </summary>
    Friend WithEvents Index57 As System.Windows.Controls.TreeViewItem

End Class
