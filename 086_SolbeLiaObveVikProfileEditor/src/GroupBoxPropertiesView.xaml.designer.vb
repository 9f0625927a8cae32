<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class GroupBoxPropertiesView
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
    
    Friend WithEvents GroupBoxPropertiesControl As Global.SolbeLia.ObveVik.ProfileEditor.GroupBoxPropertiesView
    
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
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/SolbeLia.ObveVik.ProfileEditor.Controls;component/control%20uis/groupboxp"& _ 
                "ropertiescontrol.xaml", Global.System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Function _CreateDelegate(ByVal delegateType As Global.System.Type, ByVal handler As String) As Global.System.[Delegate]
        Return Global.System.[Delegate].CreateDelegate(delegateType, Me, handler)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.GroupBoxPropertiesControl = CType(target,SolbeLia.ObveVik.ProfileEditor.GroupBoxPropertiesView)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
