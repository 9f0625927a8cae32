
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ParameterDefinitionEditor
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
    
    Friend WithEvents ParameterDefinitionControl As SolbeLia.ObveVik.ProfileEditor.ParameterDefinitionEditor
    
    Friend WithEvents ParameterTypeComboBox As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents DataSourceProperties As SolbeLia.ObveVik.ProfileEditor.ControlDataSourcePropertiesControl
    
    Friend WithEvents GroupColumnComboBox As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents IdColumnComboBox As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents ParentColumnComboBox As Global.System.Windows.Controls.ComboBox
    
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
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/SolbeLia.ObveVik.ProfileEditor.Controls;component/parameter%20uis/p"& _ 
                "arameterdefinitioncontrol.xaml", Global.System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Function _CreateDelegate(ByVal delegateType As Global.System.Type, ByVal handler As String) As Global.System.Delegate
        Return Global.System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
    
    '''<summary>
    '''Connect
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.ParameterDefinitionControl = CType(target,SolbeLia.ObveVik.ProfileEditor.ParameterDefinitionEditor)
        Else If (connectionId = 2) Then
            Me.ParameterTypeComboBox = CType(target,Global.System.Windows.Controls.ComboBox)
        Else If (connectionId = 3) Then
            Me.DataSourceProperties = CType(target,SolbeLia.ObveVik.ProfileEditor.ControlDataSourcePropertiesControl)
        Else If (connectionId = 4) Then
            Me.GroupColumnComboBox = CType(target,Global.System.Windows.Controls.ComboBox)
        Else If (connectionId = 5) Then
            Me.IdColumnComboBox = CType(target,Global.System.Windows.Controls.ComboBox)
        Else If (connectionId = 6) Then
            Me.ParentColumnComboBox = CType(target,Global.System.Windows.Controls.ComboBox)
        Else
            Me._contentLoaded = true
        End If
    End Sub
End Class
