Imports System.Windows
Imports System.Windows.Controls

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ReportOptionsWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents ReportOptions As VeldaTix.ReportOptionsWindow
    Friend WithEvents ChkBasinModel As System.Windows.Controls.CheckBox
    Friend WithEvents ChkRecap As System.Windows.Controls.CheckBox
    Friend WithEvents ChkSummary As System.Windows.Controls.CheckBox
    Friend WithEvents ChkHydro As System.Windows.Controls.CheckBox
    Friend WithEvents BtnAll As System.Windows.Controls.Button
    Friend WithEvents BeginHydLab As System.Windows.Controls.Label
    Friend WithEvents BeginHyd As System.Windows.Controls.TextBox
    Friend WithEvents EndHydLab As System.Windows.Controls.Label
    Friend WithEvents EndHyd As System.Windows.Controls.TextBox
    Friend WithEvents LimitQsLab As System.Windows.Controls.Label
    Friend WithEvents LimitQs As System.Windows.Controls.TextBox
    Friend WithEvents PrintIntervalLab As System.Windows.Controls.Label
    Friend WithEvents PrintInterval As System.Windows.Controls.TextBox
    Friend WithEvents ChkNumeric As System.Windows.Controls.CheckBox
    Friend WithEvents ChkGraphic As System.Windows.Controls.CheckBox
    Friend WithEvents ChkTcWork As System.Windows.Controls.CheckBox
    Friend WithEvents ChkStorms As System.Windows.Controls.CheckBox
    Friend WithEvents ChkPonds As System.Windows.Controls.CheckBox
    Friend WithEvents ChkRain As System.Windows.Controls.CheckBox
    Friend WithEvents ChkPgNos As System.Windows.Controls.CheckBox
    Friend WithEvents PgNoStart As System.Windows.Controls.Label
    Friend WithEvents BeginPage As System.Windows.Controls.TextBox
    Friend WithEvents Freq1yr As System.Windows.Controls.CheckBox
    Friend WithEvents Freq2yr As System.Windows.Controls.CheckBox
    Friend WithEvents Freq3yr As System.Windows.Controls.CheckBox
    Friend WithEvents Freq5yr As System.Windows.Controls.CheckBox
    Friend WithEvents Freq10yr As System.Windows.Controls.CheckBox
    Friend WithEvents Freq25yr As System.Windows.Controls.CheckBox
    Friend WithEvents Freq50yr As System.Windows.Controls.CheckBox
    Friend WithEvents Freq100yr As System.Windows.Controls.CheckBox
    Friend WithEvents BtnGenerate As System.Windows.Controls.Button
    Friend WithEvents BtnCancel As System.Windows.Controls.Button

    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/VeldaTix;component/reportoptions.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.ReportOptions = CType(target, ReportOptionsWindow)
            Return
        End If
        If (connectionId = 2) Then
            Me.ChkBasinModel = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 3) Then
            Me.ChkRecap = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 4) Then
            Me.ChkSummary = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.ChkHydro = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.BtnAll = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 7) Then
            Me.BeginHydLab = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 8) Then
            Me.BeginHyd = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.EndHydLab = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 10) Then
            Me.EndHyd = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 11) Then
            Me.LimitQsLab = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 12) Then
            Me.LimitQs = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 13) Then
            Me.PrintIntervalLab = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 14) Then
            Me.PrintInterval = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 15) Then
            Me.ChkNumeric = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 16) Then
            Me.ChkGraphic = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 17) Then
            Me.ChkTcWork = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 18) Then
            Me.ChkStorms = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 19) Then
            Me.ChkPonds = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 20) Then
            Me.ChkRain = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 21) Then
            Me.ChkPgNos = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 22) Then
            Me.PgNoStart = CType(target, System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 23) Then
            Me.BeginPage = CType(target, System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 24) Then
            Me.Freq1yr = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 25) Then
            Me.Freq2yr = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 26) Then
            Me.Freq3yr = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 27) Then
            Me.Freq5yr = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 28) Then
            Me.Freq10yr = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 29) Then
            Me.Freq25yr = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 30) Then
            Me.Freq50yr = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 31) Then
            Me.Freq100yr = CType(target, System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 32) Then
            Me.BtnGenerate = CType(target, System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 33) Then
            Me.BtnCancel = CType(target, System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
