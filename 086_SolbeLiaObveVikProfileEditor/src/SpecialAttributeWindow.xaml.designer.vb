<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class SpecialAttributeWindow
    Inherits Global.System.Windows.Window
    Implements Global.System.Windows.Markup.IComponentConnector
    
    Friend WithEvents SpecialAttributeWindow1 As Global.SolbeLia.ObveVik.ProfileEditor.SpecialAttributeWindow
    
    Friend WithEvents SpecialAttributeNameComboBox As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents CustomPropertyNameTextBox As Global.System.Windows.Controls.TextBox
    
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
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/SolbeLia.ObveVik.ProfileEditor.Controls;component/control%20uis/special"& _ 
                "attributewindow.xaml", Global.System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.SpecialAttributeWindow1 = CType(target,SolbeLia.ObveVik.ProfileEditor.SpecialAttributeWindow)
            Return
        End If
        If (connectionId = 2) Then
            Me.SpecialAttributeNameComboBox = CType(target,Global.System.Windows.Controls.ComboBox)
            Return
        End If
        If (connectionId = 3) Then
            Me.CustomPropertyNameTextBox = CType(target,Global.System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 4) Then
            Me.OkButton = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 5) Then
            Me.CancelButton = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
End Class
