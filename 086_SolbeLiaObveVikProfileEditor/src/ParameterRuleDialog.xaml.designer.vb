<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class ParameterRuleDialog
    Inherits Global.System.Windows.Window
    Implements Global.System.Windows.Markup.IComponentConnector
    
    Friend WithEvents ParameterRuleWindow As Global.SolbeLia.ObveVik.ProfileEditor.ParameterRuleDialog
    
    Friend WithEvents ControlDataTargetProperties1 As Global.SolbeLia.ObveVik.ProfileEditor.ControlDataTargetPropertiesWithoutExpander
    
    Friend WithEvents ParameterValueTextBox As Global.System.Windows.Controls.TextBox
    
    Friend WithEvents CaseInsensitiveCheckBox As Global.System.Windows.Controls.CheckBox
    
    Friend WithEvents OkButton As Global.System.Windows.Controls.Button
    
    Friend WithEvents CancelButton As Global.System.Windows.Controls.Button
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/SolbeLia.ObveVik.ProfileEditor.Controls;component/control%20uis/parameter"& _ 
                "rulewindow.xaml", Global.System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.ParameterRuleWindow = CType(target,SolbeLia.ObveVik.ProfileEditor.ParameterRuleDialog)
            Return
        End If
        If (connectionId = 2) Then
            Me.ControlDataTargetProperties1 = CType(target,SolbeLia.ObveVik.ProfileEditor.ControlDataTargetPropertiesWithoutExpander)
            Return
        End If
        If (connectionId = 3) Then
            Me.ParameterValueTextBox = CType(target,Global.System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 4) Then
            Me.CaseInsensitiveCheckBox = CType(target,Global.System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.OkButton = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 6) Then
            Me.CancelButton = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
End Class
