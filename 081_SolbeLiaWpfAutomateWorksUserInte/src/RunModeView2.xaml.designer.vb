'''<summary>
'''RunModeView2
'''</summary>
Partial Public Class RunModeView2
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",13)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ThisControl As RunModeView2
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",18)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents HeaderRow As System.Windows.Controls.RowDefinition
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",19)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents RunButtonRow As System.Windows.Controls.RowDefinition
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",20)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ProgressBarRow As System.Windows.Controls.RowDefinition
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",21)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents CommandGridRow As System.Windows.Controls.RowDefinition
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",22)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents GridSplitterRow As System.Windows.Controls.RowDefinition
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",23)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents PropertyGridRow As System.Windows.Controls.RowDefinition
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",25)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents StopButton As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",44)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents StartButton As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",77)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents StartModelConfiguratorButton As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",101)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents CommandGrid As System.Windows.Controls.DataGrid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",123)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents PropertyGrid As QuaneniaSoftware.Windows.Controls.Grids.PropertyGrid
    
    #End ExternalSource
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/SolbeLia.Wpf.AutomateWorks.UserInterface;component/ui2/runmode/runmodeview2.xaml" &
                    "", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining),  _
     System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
    
    '''<summary>
    '''Connect
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.ThisControl = CType(target,RunModeView2)
            Return
        End If
        If (connectionId = 2) Then
            Me.HeaderRow = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 3) Then
            Me.RunButtonRow = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 4) Then
            Me.ProgressBarRow = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 5) Then
            Me.CommandGridRow = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 6) Then
            Me.GridSplitterRow = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 7) Then
            Me.PropertyGridRow = CType(target,System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 8) Then
            Me.StopButton = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 9) Then
            Me.StartButton = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 10) Then
            Me.StartModelConfiguratorButton = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 11) Then
            Me.CommandGrid = CType(target,System.Windows.Controls.DataGrid)
            
            #ExternalSource("..\..\..\UI2\RunMode\RunModeView2.xaml",102)
            AddHandler Me.CommandGrid.SelectionChanged, New System.Windows.Controls.SelectionChangedEventHandler(AddressOf Me.DataGrid_SelectionChanged)
            
            #End ExternalSource
            Return
        End If
        If (connectionId = 12) Then
            Me.PropertyGrid = CType(target,QuaneniaSoftware.Windows.Controls.Grids.PropertyGrid)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
