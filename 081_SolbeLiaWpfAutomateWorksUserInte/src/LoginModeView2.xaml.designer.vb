Option Strict On
Option Explicit On


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class LoginModeView2
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    
    Friend WithEvents LoginModeView As LoginModeView2
    
    Friend WithEvents txtLoggedOut As System.Windows.Controls.TextBlock
    
    Friend WithEvents UserNameTextBox As System.Windows.Controls.TextBox
    
    Friend WithEvents txtUsername As System.Windows.Controls.TextBlock
    
    Friend WithEvents PasswordBox As System.Windows.Controls.PasswordBox
    
    Friend WithEvents txtPassword As System.Windows.Controls.TextBlock
    
    Friend WithEvents LoginButton As System.Windows.Controls.Button
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/SolbeLia.Wpf.AutomateWorks.UserInterface;component/ui2/loginmode/loginmodevie" &  _
                "w2.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.LoginModeView = CType(target,LoginModeView2)
            Return
        End If
        If (connectionId = 2) Then
            Me.txtLoggedOut = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 3) Then
            Me.UserNameTextBox = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 4) Then
            Me.txtUsername = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 5) Then
            Me.PasswordBox = CType(target,System.Windows.Controls.PasswordBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.txtPassword = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 7) Then
            
            AddHandler CType(target,System.Windows.Documents.Hyperlink).Click, New System.Windows.RoutedEventHandler(AddressOf Me.Hyperlink_Click)
            Return
        End If
        If (connectionId = 8) Then
            Me.LoginButton = CType(target,System.Windows.Controls.Button)
            
            AddHandler Me.LoginButton.Click, New System.Windows.RoutedEventHandler(AddressOf Me.LoginButton_Click)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
